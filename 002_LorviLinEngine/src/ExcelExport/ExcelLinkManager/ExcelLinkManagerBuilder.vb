Imports System.Threading.Tasks
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Resolve.BulkResolvePage
Imports LorviLin.Engine.ExcelExport.HideTextExports.Manager
Imports LorviLin.Engine.ExcelExport.LorviLinLink.LinksBreaker
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.HideTextExports
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.PowerPoint
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.UI.UserPrompts

Namespace ExcelExport.ExcelLinkManager
    ''' <summary>
    ''' Builds the view model of one link manager pane for the active presentation, over the
    ''' services shared by all panes (the pages built here need no prompt, links breaker or update
    ''' notifier, which the command hands on).
    ''' </summary>
    Public Class ExcelLinkManagerBuilder
        Private ReadOnly _application As Application
        Private ReadOnly _dispatcher As IThreadDispatcher
        Private ReadOnly _hideTextExportsManager As IHideTextExportsManager
        Private ReadOnly _presentationViewTypeWatcher As IPresentationViewTypeWatcher
        Private ReadOnly _openedExcelLinkManagers As OpenedExcelLinkManagers
        Private _unhidePowerPointTextExport As Boolean
        Private _existingUpdates As List(Of LinkInformation)
        Private _issueViewActive As Boolean

        Public Sub New(application As Application,
                       dispatcher As IThreadDispatcher,
                       hideTextExportsManager As IHideTextExportsManager,
                       presentationViewTypeWatcher As IPresentationViewTypeWatcher,
                       userPromptService As IUserPromptService,
                       linksBreakerService As ILinksBreakerService,
                       linkUpdatesNotifier As Updater.LinkUpdatesNotifier,
                       openedExcelLinkManagers As OpenedExcelLinkManagers)
            _application = application
            _dispatcher = dispatcher
            _hideTextExportsManager = hideTextExportsManager
            _presentationViewTypeWatcher = presentationViewTypeWatcher
            _openedExcelLinkManagers = openedExcelLinkManagers
        End Sub

        ''' <summary>
        ''' The hidden text exports of the presentation are shown again when the pane is built.
        ''' </summary>
        Public Function UnhidePowerPointTextExport() As ExcelLinkManagerBuilder
            _unhidePowerPointTextExport = True
            Return Me
        End Function

        ''' <summary>
        ''' The results of an update run outside the pane are shown on the loaded links.
        ''' </summary>
        Public Function WithExistingUpdates(existingUpdates As List(Of LinkInformation)) As ExcelLinkManagerBuilder
            _existingUpdates = existingUpdates
            Return Me
        End Function

        ''' <summary>
        ''' The pane opens on the issues once the links are loaded.
        ''' </summary>
        Public Function WithIssueViewActive() As ExcelLinkManagerBuilder
            _issueViewActive = True
            Return Me
        End Function

        Public Function Build() As ExcelLinkManagerViewModel
            Dim presentation As Presentation = _application.ActivePresentation
            If _unhidePowerPointTextExport Then _hideTextExportsManager.Unhide(New PresentationWrapper(presentation))

            Dim cachingLinkRepository As New CachingLinkRepository(New PresentationExtractor(presentation, _dispatcher))
            Dim refreshCommand As New RefreshLinkRepositoryCommand(cachingLinkRepository)
            Dim linksUpdater As New Updater.LinksUpdater(cachingLinkRepository, _dispatcher, Engine.PowerPoint)
            Dim createNoLinksPage As Func(Of IExcelLinkManagerNavigationService, IPageViewModel) = Function(navigation) New NoLinksPageViewModel(refreshCommand)
            Dim createBulkResolvePage As Func(Of IEnumerable(Of LinkWithAssociatedSlide), IExcelLinkManagerNavigationService, IPageViewModel) =
                Function(links, navigation) New BulkResolvePageViewModel(links.ToList(), linksUpdater, cachingLinkRepository, navigation, _dispatcher,
                                                                         Function(lorviLinLinks) WorkbookParser.GetPotentialSourcesMultiple(ExcelAppFinder.GetExcelObjects(), lorviLinLinks),
                                                                         Function(link) ExportID.GetTimeFromString(link.StoredSourceInformation.Id.StrLastExportDate).ToLocalTime())

            ' The update, issues and single resolve pages fall back on the pages that exist.
            Dim navigationService As New ExcelLinkManagerNavigationService(
                createNoLinksPage,
                createNoLinksPage,
                createNoLinksPage,
                Function(link, navigation) createBulkResolvePage.Invoke({link}, navigation),
                createBulkResolvePage,
                cachingLinkRepository)
            navigationService.Init()

            Dim viewModel As New ExcelLinkManagerViewModel(_application, cachingLinkRepository, UserSettings.Instance, _presentationViewTypeWatcher,
                                                          presentation, navigationService, _openedExcelLinkManagers)
            ' Not awaited; the view model hears of the end through the repository's Loaded event.
            LoadAsync(cachingLinkRepository, navigationService).FireAndForget(Nothing)
            Return viewModel
        End Function

        Private Async Function LoadAsync(cachingLinkRepository As ICachingLinkRepository, navigationService As IExcelLinkManagerNavigationService) As Task
            Await cachingLinkRepository.LoadAsync()
            If _existingUpdates IsNot Nothing Then Await cachingLinkRepository.SetLinkInformation(_existingUpdates)
            If _issueViewActive Then navigationService.NavigateToIssuePage()
        End Function
    End Class
End Namespace
