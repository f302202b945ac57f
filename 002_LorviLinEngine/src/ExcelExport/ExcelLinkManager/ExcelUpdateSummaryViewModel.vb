' Shows the result summary after Excel links are updated. It handles the repository's LinksUpdated
' event by counting successful and failed updates, then exposes pluralized messages and visibility
' flags for binding. Each batch refreshes the counts and raises change notifications for every
' derived property. It then makes the summary visible and flips RestartStoryBoard so the view can
' start its fade-in again. The close and see-issues commands hide the summary; see-issues first
' navigates to the issue page.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace ExcelExport.ExcelLinkManager

    Public Class ExcelUpdateSummaryViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Its LinksUpdated event is the only thing that changes the update counts.
        ''' </summary>
        Private ReadOnly _linkRepository As ILinkRepository
        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService
        ''' <summary>
        ''' Counts from the most recent batch only; both stay 0 until the first batch arrives.
        ''' </summary>
        Private _numberOfSuccessfulUpdates As Integer
        Private _numberOfFailedUpdates As Integer

        Private _isUpdateResultSummaryVisible As Boolean
        ''' <summary>
        ''' Only changes matter: the value is flipped on every batch, so its current True or False
        ''' carries no meaning.
        ''' </summary>
        Private _restartStoryBoard As Boolean

        Public Sub New(linkRepository As ILinkRepository, excelLinkManagerNavigationService As IExcelLinkManagerNavigationService, showSeeIssuesCallToActions As Boolean)
            _linkRepository = linkRepository
            _excelLinkManagerNavigationService = excelLinkManagerNavigationService
            ' Goes through the setter, so a True value also raises a change notification during
            ' construction.
            ShowSeeIssuesCallToAction = showSeeIssuesCallToActions
            ' Subscribes last, after both dependencies are stored, because the handler relies on
            ' them.
            AddHandlers()
        End Sub

        Public Property IsUpdateResultSummaryVisible As Boolean
            Get
                Return _isUpdateResultSummaryVisible
            End Get
            Set(value As Boolean)
                ' The equality guard suppresses notifications when the value is unchanged.
                If (_isUpdateResultSummaryVisible = value) Then Return
                _isUpdateResultSummaryVisible = value
                NotifyPropertyChanged()
            End Set
        End Property

        Public Property RestartStoryBoard As Boolean
            Get
                Return _restartStoryBoard
            End Get
            Set
                ' Same guard as IsUpdateResultSummaryVisible.
                If (_restartStoryBoard = Value) Then Return
                _restartStoryBoard = Value
                NotifyPropertyChanged()
            End Set
        End Property

        Public ReadOnly Property SuccessfulUpdateSummary As String
            Get
                ' Passes the success count to pick the singular or plural text, then the count and
                ' the total as values; e.g. 2 successes out of 3 use the plural text with 2 and 3.
                Return Messages.Pluralize(_numberOfSuccessfulUpdates, ExcelCommonMessages.ExcelLinkManager.SuccessfulUpdateSummarySingular,
                                                 ExcelCommonMessages.ExcelLinkManager.SuccessfulUpdateSummaryPlural,
                                                 _numberOfSuccessfulUpdates, NumberOfLinkUpdates)
            End Get
        End Property

        Public ReadOnly Property SuccessfulUpdateSummaryIsVisible As Boolean
            Get
                ' Hidden when a batch has no successes, for example when every update failed.
                Return _numberOfSuccessfulUpdates > 0
            End Get
        End Property

        Public ReadOnly Property FailedUpdateSummary As String
            Get
                Return Messages.Pluralize(_numberOfFailedUpdates, ExcelCommonMessages.ExcelLinkManager.FailedUpdateSummarySingular,
                                                 ExcelCommonMessages.ExcelLinkManager.FailedUpdateSummaryPlural,
                                                 _numberOfFailedUpdates, NumberOfLinkUpdates)
            End Get
        End Property

        Public ReadOnly Property FailedUpdateSummaryIsVisible As Boolean
            Get
                ' False when the batch has no issues, e.g. after 3 successful updates.
                Return _numberOfFailedUpdates > 0
            End Get
        End Property

        Private Sub HideUpdateResultSummary()
            IsUpdateResultSummaryVisible = False
        End Sub

        Private Sub AddHandlers()
            AddHandler _linkRepository.LinksUpdated, AddressOf OnLinksUpdated
        End Sub

        ''' <summary>
        ''' Occurs when Excel link are updated
        ''' </summary>
        ''' <param name="updates">Link updates</param>
        Private Sub OnLinksUpdated(updates As IList(Of LinkUpdate))
            UpdateResultSummaryInfo(updates)
            LaunchUpdateResultSummaryFadeInAnimation()
        End Sub

        Private Sub UpdateResultSummaryInfo(updates As IList(Of LinkUpdate))
            ' Updates whose status is neither SuccessfullyUpdated nor an issue fall into neither
            ' count.
            _numberOfSuccessfulUpdates = updates.AsEnumerable().Count(Function(update) update.NewLinkWithAssociatedSlide.Status = LinkWithAssociatedSlide.UpdateStatus.SuccessfullyUpdated)
            _numberOfFailedUpdates = updates.AsEnumerable().Count(Function(update) update.NewLinkWithAssociatedSlide.Status.IsIssue())

            ' These getters compute from the private counters, which raise no notifications
            ' themselves, so every dependent property is announced here. SeeAllIssuesLabel is
            ' included because it depends on the failed count.
            NotifyPropertiesChanged({NameOf(SuccessfulUpdateSummary), NameOf(FailedUpdateSummary),
                                     NameOf(SuccessfulUpdateSummaryIsVisible), NameOf(FailedUpdateSummaryIsVisible),
                                     NameOf(SeeAllIssuesLabel)})
        End Sub

        Private Sub LaunchUpdateResultSummaryFadeInAnimation()
            ' Between two batches the summary may still be visible, so this setter can raise
            ' nothing. Flipping RestartStoryBoard guarantees a change notification for every
            ' batch.
            IsUpdateResultSummaryVisible = True
            RestartStoryBoard = Not RestartStoryBoard
        End Sub

        Private ReadOnly Property NumberOfLinkUpdates As Integer
            Get
                ' Excludes updates in neither state: a batch of 4 with 2 successes, 1 issue and 1
                ' other gives 3.
                Return _numberOfSuccessfulUpdates + _numberOfFailedUpdates
            End Get
        End Property

        ''' <summary>
        ''' Only hides the summary; the counts and messages stay until the next batch.
        ''' </summary>
        Public Property CloseCommand As ICommand = New ActionCommand(AddressOf HideUpdateResultSummary, True, "Close Summary Messages")

        Public ReadOnly Property SeeAllIssuesCommand As ICommand = New ActionCommand(AddressOf SeeAllIssues, True, "Excel Link Manager pane: see all issues")

        Private Sub SeeAllIssues()
            ' Navigates first, then hides the summary, so the summary is dismissed when the user
            ' leaves for the issue page.
            _excelLinkManagerNavigationService.NavigateToIssuePage()
            HideUpdateResultSummary()
        End Sub

        Public Property ShowSeeIssuesCallToAction As Boolean
            Get
                Return _showSeeIssuesCallToAction
            End Get
            Set(value As Boolean)
                If (_showSeeIssuesCallToAction = value) Then Return
                _showSeeIssuesCallToAction = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Backing field for ShowSeeIssuesCallToAction, declared after its property.
        ''' </summary>
        Private _showSeeIssuesCallToAction As Boolean

        Public ReadOnly Property SeeAllIssuesLabel As String
            Get
                ' Picks the singular or plural label from the failed count alone and passes no
                ' format values; e.g. 1 failure gives SeeTheIssue.
                Return Messages.Pluralize(
                    _numberOfFailedUpdates,
                    ExcelCommonMessages.ExcelLinkManager.SeeTheIssue,
                    ExcelCommonMessages.ExcelLinkManager.SeeIssues)
            End Get
        End Property

    End Class

End Namespace
