' Drives page navigation for the Excel link manager by keeping a stack of page view models whose
' last entry is the current page. Pages are built on demand by injected factories, each handed
' this service so the page can navigate onward or back. Every push, and every removal of the top
' page, raises CurrentPageChanged. The update page is built once in Init, which must run before
' CurrentPage is read, and is reused whenever navigation returns to it. Other pages are disposed
' when removed or when the stack is reset; the update page is disposed only in Dispose.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository

Namespace ExcelExport.ExcelLinkManager
    
    Public Class ExcelLinkManagerNavigationService
        Implements IExcelLinkManagerNavigationService

        ''' <summary>
        ''' Each factory receives this service so the page it builds can ask for further navigation.
        ''' </summary>
        Private ReadOnly _createUpdatePageViewModel As Func(Of IExcelLinkManagerNavigationService, IPageViewModel)
        Private ReadOnly _createIssuesPageViewModel As Func(Of IExcelLinkManagerNavigationService, IPageViewModel)
        Private ReadOnly _createNoLinksPageViewModel As Func(Of IExcelLinkManagerNavigationService, IPageViewModel)
        Private ReadOnly _createResolvePageViewModel As Func(Of LinkWithAssociatedSlide, IExcelLinkManagerNavigationService, IPageViewModel)
        Private ReadOnly _createBulkResolvePageViewModel As Func(Of IEnumerable(Of LinkWithAssociatedSlide), IExcelLinkManagerNavigationService, IPageViewModel)
        ''' <summary>
        ''' Used only to find which links have an issue status before choosing between the issues
        ''' page and a single resolve page.
        ''' </summary>
        Private ReadOnly _cachingLinkRepository As ILinkRepository

        ''' <summary>
        ''' Built once by Init and kept across stack resets so the same page object is shown again;
        ''' only Dispose releases it.
        ''' </summary>
        Private _updatePageViewModel As IPageViewModel

        ''' <summary>
        ''' The last entry is the current page; NavigateTo appends, NavigateToPreviousPage removes
        ''' and DisposeNavigationStack empties it.
        ''' </summary>
        Private ReadOnly _navigationStack As New List(Of IPageViewModel)

        Public Sub New(createUpdatePageViewModel As Func(Of IExcelLinkManagerNavigationService, IPageViewModel),
                       createIssuesPageViewModel As Func(Of IExcelLinkManagerNavigationService, IPageViewModel),
                       createNoLinksPageViewModel As Func(Of IExcelLinkManagerNavigationService, IPageViewModel),
                       createResolvePageViewModel As Func(Of LinkWithAssociatedSlide, IExcelLinkManagerNavigationService, IPageViewModel),
                       createBulkResolvePageViewModel As Func(Of IEnumerable(Of LinkWithAssociatedSlide), IExcelLinkManagerNavigationService, IPageViewModel),
                       cachingLinkRepository As ILinkRepository)
            _createUpdatePageViewModel = createUpdatePageViewModel
            _createIssuesPageViewModel = createIssuesPageViewModel
            _createNoLinksPageViewModel = createNoLinksPageViewModel
            _createResolvePageViewModel = createResolvePageViewModel
            _createBulkResolvePageViewModel = createBulkResolvePageViewModel
            _cachingLinkRepository = cachingLinkRepository
        End Sub

        Public Sub Init()

            _updatePageViewModel = _createUpdatePageViewModel.Invoke(Me)
            _navigationStack.Add(_updatePageViewModel)

            NavigateTo(_updatePageViewModel)
        End Sub


        Public Event CurrentPageChanged() Implements IExcelLinkManagerNavigationService.CurrentPageChanged

        Public ReadOnly Property CurrentPage As IPageViewModel Implements IExcelLinkManagerNavigationService.CurrentPage
            Get
                ' Last throws on an empty list, so this can only be read after Init has pushed the
                ' update page.
                Return _navigationStack.Last
            End Get
        End Property

        Public Sub NavigateToIssuePage() Implements IExcelLinkManagerNavigationService.NavigateToIssuePage
            Dim links = _cachingLinkRepository.GetAllLinks()

            ' Check if only one link has issues.
            ' In this case, go directly to resolve issue page.
            Dim linksWithIssues = links.Where(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status.IsIssue()).ToList()
            ' Exactly one issue skips the list: of three links with one issue, that link goes
            ' straight to its resolve page, while zero or two or more issues open the issues page.
            If linksWithIssues.Count = 1 Then 
                NavigateToResolvePage(linksWithIssues.First())
            Else
                NavigateTo(_createIssuesPageViewModel.Invoke(Me))
            End If
        End Sub

        Public Sub NavigateNoLinksPage() Implements IExcelLinkManagerNavigationService.NavigateNoLinksPage
            NavigateTo(_createNoLinksPageViewModel.Invoke(Me))
        End Sub

        Public Sub NavigateToUpdatePage() Implements IExcelLinkManagerNavigationService.NavigateToUpdatePage
            ' Resetting first leaves the update page as the only entry, with every earlier page
            ' disposed rather than kept beneath it.
            DisposeNavigationStack()
            NavigateTo(_updatePageViewModel)
        End Sub

        Public Sub NavigateToPreviousPage(pageCaller As IPageViewModel) Implements IExcelLinkManagerNavigationService.NavigateToPreviousPage
            
            ' Taken before removal because Last changes afterwards; a caller lower in the stack is
            ' disposed and dropped without changing the current page or raising the event.
            Dim isCurrentPage As Boolean = _navigationStack.Last Is pageCaller
            pageCaller.Dispose()
            _navigationStack.Remove(pageCaller)
            
            If isCurrentPage Then RaiseEvent CurrentPageChanged
        End Sub

        Public Sub NavigateToResolvePage(link As LinkWithAssociatedSlide) Implements IExcelLinkManagerNavigationService.NavigateToResolvePage
            NavigateTo(_createResolvePageViewModel.Invoke(link, Me))
        End Sub

        Public Sub NavigateToBulkResolvePage(links As IEnumerable(Of LinkWithAssociatedSlide)) Implements IExcelLinkManagerNavigationService.NavigateToBulkResolvePage
            NavigateTo(_createBulkResolvePageViewModel.Invoke(links, Me))
        End Sub

        Private Sub NavigateTo(viewModel As IPageViewModel)
            _navigationStack.Add(viewModel)
            ' Listeners re-read CurrentPage on this event, so each push must raise it.
            RaiseEvent CurrentPageChanged()
        End Sub

        
        Private Sub DisposeNavigationStack()
            ' The update page is matched by reference and skipped because it is reused after the
            ' reset; all other pages are disposed before the list is cleared.
            _navigationStack.Where(Function(page) Not page Is _updatePageViewModel).ForEach(Sub(page) page.Dispose())
            _navigationStack.Clear()
        End Sub

        Public Sub Dispose() Implements IExcelLinkManagerNavigationService.Dispose
            DisposeNavigationStack()
            ' Released separately because DisposeNavigationStack never disposes it.
            _updatePageViewModel.Dispose()
        End Sub
    End Class
End Namespace
