' Feeds an issues bar with a count of links whose status is an issue and that pass the active
' filter, plus texts built from that count. The constructor subscribes to three repository events
' and to filter changes. Each event recomputes the count from the full link list, and the count
' setter announces both texts. Dispose must be called to detach those subscriptions.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.UpdatePage
Public Class IssuesBarViewModel
    Inherits NotifyPropertyChangedBase
    Implements IDisposable

    Private ReadOnly _linkRepository As ILinkRepository
    ''' <summary>
    ''' Backing value for the filtered issue count; it is rewritten on every subscribed event.
    ''' </summary>
    Private _numberOfGlobalFailedUpdatesAmongFilteredLinks As Integer

    Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService
    Private ReadOnly _filtersViewModel As IFiltersViewModel

    Sub New(linkRepository As ILinkRepository, excelLinkManagerNavigationService As IExcelLinkManagerNavigationService, filtersViewModel As IFiltersViewModel)
        _linkRepository = linkRepository
        _excelLinkManagerNavigationService = excelLinkManagerNavigationService
        _filtersViewModel = filtersViewModel
        SeeAllIssuesAction = New ActionCommand(Sub() _excelLinkManagerNavigationService.NavigateToIssuePage(), True, "Excel Link Manager pane: see all issues")
        AddHandlers()
    End Sub

    Private Property NumberOfGlobalFailedUpdatesAmongFilteredLinks As Integer
        Get
            Return _numberOfGlobalFailedUpdatesAmongFilteredLinks
        End Get
        Set(value As Integer)
            _numberOfGlobalFailedUpdatesAmongFilteredLinks = value
            ' There is no equality check, so every recompute re-announces both texts, which are
            ' the only members derived from this count.
            NotifyPropertiesChanged("GlobalFailedUpdateSummary", "SeeIssues")
        End Set
    End Property

    Public ReadOnly Property GlobalFailedUpdateSummary As String
        Get
            ' When any filter is selected, the wording changes to show the count is limited to
            ' filtered links. The count is passed both to choose the singular or plural form and
            ' as the value shown in the message.
            If _filtersViewModel.NbSelectedFilters > 0 Then
                Return Messages.Pluralize(
                    NumberOfGlobalFailedUpdatesAmongFilteredLinks,
                    ExcelCommonMessages.ExcelLinkManager.GlobalFailedUpdateSummarySingularWithActiveFilters,
                    ExcelCommonMessages.ExcelLinkManager.GlobalFailedUpdateSummaryPluralWithActiveFilters,
                    NumberOfGlobalFailedUpdatesAmongFilteredLinks
                )
            Else
                Return Messages.Pluralize(
                    NumberOfGlobalFailedUpdatesAmongFilteredLinks,
                    ExcelCommonMessages.ExcelLinkManager.GlobalFailedUpdateSummarySingular,
                    ExcelCommonMessages.ExcelLinkManager.GlobalFailedUpdateSummaryPlural,
                    NumberOfGlobalFailedUpdatesAmongFilteredLinks
                )
            End If
        End Get
    End Property

    Public ReadOnly Property SeeIssues As String
        Get
            ' No count argument is passed here, so the count only chooses between the two
            ' wordings.
            Return Messages.Pluralize(
                NumberOfGlobalFailedUpdatesAmongFilteredLinks,
                ExcelCommonMessages.ExcelLinkManager.SeeTheIssue,
                ExcelCommonMessages.ExcelLinkManager.SeeIssues
            )
        End Get
    End Property

    ''' <summary>
    ''' Ignores the active filter and rescans every link on each read, so it can be True while the
    ''' filtered count is zero.
    ''' </summary>
    Public ReadOnly Property AnyIssues As Boolean
        Get
            Dim links = _linkRepository.GetAllLinks()
            Return links.Any(Function(link) link.Status.IsIssue())
        End Get
    End Property

    Public Property SeeAllIssuesAction As ICommand

    Private Sub AddHandlers()
        AddHandler _linkRepository.LinksAdded, AddressOf OnLinksAdded
        AddHandler _linkRepository.LinksRemoved, AddressOf OnLinksRemoved
        AddHandler _linkRepository.LinksUpdated, AddressOf OnLinksUpdated
        AddHandler _filtersViewModel.FilterChanged, AddressOf OnFilterChanged
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler _linkRepository.LinksAdded, AddressOf OnLinksAdded
        RemoveHandler _linkRepository.LinksRemoved, AddressOf OnLinksRemoved
        RemoveHandler _linkRepository.LinksUpdated, AddressOf OnLinksUpdated
        RemoveHandler _filtersViewModel.FilterChanged, AddressOf OnFilterChanged
    End Sub

    Private Sub OnLinksAdded(links As IList(Of LinkWithAssociatedSlide))
        UpdateNumberOfGlobalFailedUpdatesInfo()
    End Sub

    Private Sub OnLinksRemoved(links As IList(Of LinkWithAssociatedSlide))
        UpdateNumberOfGlobalFailedUpdatesInfo()
        ' Removing or updating links can change whether any issue exists, so AnyIssues is
        ' announced alongside the recomputed count.
        NotifyPropertiesChanged(NameOf(AnyIssues))
    End Sub

    Private Sub OnLinksUpdated(updates As IList(Of LinkUpdate))
        UpdateNumberOfGlobalFailedUpdatesInfo()
        NotifyPropertiesChanged(NameOf(AnyIssues))
    End Sub

    ''' <summary>
    ''' A filter change affects only the filtered count, because AnyIssues does not depend on the
    ''' filter.
    ''' </summary>
    Private Sub OnFilterChanged(unused As IFilter)
        UpdateNumberOfGlobalFailedUpdatesInfo()
    End Sub

    ''' <summary>
    ''' Recounts from the whole repository rather than applying the event payload. For example, with
    ''' five links of which two are issues and one passes the filter, the count becomes 1.
    ''' </summary>
    Private Sub UpdateNumberOfGlobalFailedUpdatesInfo()
        Dim allLinks = _linkRepository.GetAllLinks()
        NumberOfGlobalFailedUpdatesAmongFilteredLinks = allLinks _
            .Where(Function(linkWithAssociatedSlide) linkWithAssociatedSlide.Status.IsIssue() AndAlso MatchesFilter(linkWithAssociatedSlide)) _
            .Count()
    End Sub

    ''' <summary>
    ''' With no active filter, every issue link is counted.
    ''' </summary>
    Private Function MatchesFilter(linkWithAssociatedSlide As LinkWithAssociatedSlide) As Boolean
        If _filtersViewModel.ActiveFilter Is Nothing Then
            Return True
        End If

        Return _filtersViewModel.ActiveFilter.IsValid(linkWithAssociatedSlide)
    End Function

    ''' <summary>
    ''' Detaching the four handlers removes the delegates the repository and filters view model hold
    ''' to this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandlers()
    End Sub
End Class
End Namespace
