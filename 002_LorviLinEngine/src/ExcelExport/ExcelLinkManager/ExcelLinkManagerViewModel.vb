' Backs the Excel Link Manager pane for one PowerPoint presentation and picks which page it shows.
' Link repository events (loaded, refreshed, links removed) all lead to NavigateIfNecessary, which
' moves between the update page and the no-links page depending on whether any links exist. A
' view-type watcher drives an overlay flag for the presentation's current view. Unchecking the
' toggle hides the pane in every window, shows a survey and turns the setting back off. Handlers
' attached in the constructor must be detached through Dispose, which also disposes the repository
' and the navigation service passed in.
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Tools.Extensions.WindowExtensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint.PptDocumentWindowsExtensions
Imports LorviLin.Stats.Tracking
Imports Microsoft.Office.Interop

Namespace ExcelExport.ExcelLinkManager
    ''' <summary>
    ''' Takes ownership of the repository and navigation service it receives, since Dispose disposes
    ''' them. The view model therefore must not share them with another live instance.
    ''' </summary>
    Public Class ExcelLinkManagerViewModel
        Inherits NotifyPropertyChangedBase
        Implements IDisposable

        Private ReadOnly _application As MsPowerPoint.Application
        Private ReadOnly _cachingLinkRepository As Repository.ICachingLinkRepository
        Private ReadOnly _settings As IExcelLinkManagerSettings
        Private ReadOnly _presentationViewTypeWatcher As PowerPoint.IPresentationViewTypeWatcher
        Private ReadOnly _presentation As MsPowerPoint.Presentation
        Private ReadOnly _excelLinkManagerNavigationService As IExcelLinkManagerNavigationService
        ''' <summary>
        ''' Registry this instance joins on construction and leaves on Dispose.
        ''' </summary>
        Private ReadOnly _openedExcelLinkManagers As OpenedExcelLinkManagers

        Private _isWrongViewOverlayVisible As Boolean
        Public Sub New(application As MsPowerPoint.Application,
                       cachingLinkRepository As Repository.ICachingLinkRepository,
                       settings As IExcelLinkManagerSettings,
                       presentationViewTypeWatcher As PowerPoint.IPresentationViewTypeWatcher,
                       presentation As MsPowerPoint.Presentation,
                       excelLinkManagerNavigationService As IExcelLinkManagerNavigationService,
                       openedExcelLinkManagers As OpenedExcelLinkManagers)
            _application = application
            _cachingLinkRepository = cachingLinkRepository
            _settings = settings
            _presentationViewTypeWatcher = presentationViewTypeWatcher
            _presentation = presentation
            _excelLinkManagerNavigationService = excelLinkManagerNavigationService
            _openedExcelLinkManagers = openedExcelLinkManagers

            ' The overlay is set from the view type read now, so it is correct before any
            ' view-type change event arrives.
            _openedExcelLinkManagers.Subscribe(Me)
            SetWrongViewOverlayVisibility(presentationViewTypeWatcher.GetActualViewType(_presentation))
            AddHandlers()
        End Sub

        ''' <summary>
        ''' Must list exactly the same event and handler pairs as RemoveHandlers, or Dispose leaves
        ''' this instance attached to the repository, navigation service and watcher.
        ''' </summary>
        Private Sub AddHandlers()
            AddHandler _cachingLinkRepository.Loaded, AddressOf Loaded
            AddHandler _cachingLinkRepository.ExceptionWhileLoading, AddressOf OnExceptionWhileLoading
            AddHandler _cachingLinkRepository.Refreshed, AddressOf Refreshed
            AddHandler _cachingLinkRepository.ExceptionWhileRefreshing, AddressOf OnExceptionWhileRefreshing
            AddHandler _cachingLinkRepository.LinksRemoved, AddressOf OnLinksRemoved
            AddHandler _excelLinkManagerNavigationService.CurrentPageChanged, AddressOf UpdateCurrentPage
            AddHandler _presentationViewTypeWatcher.PresentationViewTypeChanged, AddressOf OnPresentationViewTypeChanged
        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler _cachingLinkRepository.Loaded, AddressOf Loaded
            RemoveHandler _cachingLinkRepository.ExceptionWhileLoading, AddressOf OnExceptionWhileLoading
            RemoveHandler _cachingLinkRepository.Refreshed, AddressOf Refreshed
            RemoveHandler _cachingLinkRepository.ExceptionWhileRefreshing, AddressOf OnExceptionWhileRefreshing
            RemoveHandler _cachingLinkRepository.LinksRemoved, AddressOf OnLinksRemoved
            RemoveHandler _excelLinkManagerNavigationService.CurrentPageChanged, AddressOf UpdateCurrentPage
            RemoveHandler _presentationViewTypeWatcher.PresentationViewTypeChanged, AddressOf OnPresentationViewTypeChanged
        End Sub

        Public ReadOnly Property Presentation As MsPowerPoint.Presentation
            Get
                Return _presentation
            End Get
        End Property

        Public ReadOnly Property CurrentPage As IPageViewModel
            Get
                Return _excelLinkManagerNavigationService.CurrentPage
            End Get
        End Property

        ''' <summary>
        ''' The page is stored in the navigation service, so this only re-raises the change for
        ''' bindings on CurrentPage.
        ''' </summary>
        Private Sub UpdateCurrentPage()
            NotifyPropertyChanged(NameOf(CurrentPage))
        End Sub

        Public Property IsWrongViewOverlayVisible As Boolean
            Get
                Return _isWrongViewOverlayVisible
            End Get
            Private Set(value As Boolean)
                ' Equal values return early, so repeated view events with the same result raise no
                ' notification.
                If _isWrongViewOverlayVisible = value Then Return

                _isWrongViewOverlayVisible = value

                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Starts True and is cleared on the first Loaded or ExceptionWhileLoading event, so a
        ''' failed load also ends the opening state.
        ''' </summary>
        Private _isOpening As Boolean = True

        Public Property IsOpening As Boolean
            Get
                Return _isOpening
            End Get

            Set(value As Boolean)
                _isOpening = value
                NotifyPropertiesChanged(NameOf(IsOpening))
            End Set
        End Property

        ''' <summary>
        ''' The initial value is read once from the user settings when the instance is created.
        ''' </summary>
        Private _excelLinkManagerToggleIsChecked As Boolean = UserSettings.Instance.ExcelLinkManagerReplacesUpdateAll
        Public Property ExcelLinkManagerToggleIsChecked As Boolean
            Get
                Return _excelLinkManagerToggleIsChecked
            End Get
            Set(value As Boolean)
                ' The incoming value is ignored and the setter works one way only. While checked,
                ' any assignment unchecks it and starts the switch back. Once unchecked, every
                ' later assignment does nothing, so the switch back runs at most once per
                ' instance.
                If Not _excelLinkManagerToggleIsChecked Then Return
                _excelLinkManagerToggleIsChecked = False
                NotifyPropertyChanged()
                SwitchBackToUpdateAllAsync().FireAndForget(Nothing)
            End Set
        End Property

        Private Sub Loaded(size As Integer)
            IsOpening = False
            NavigateIfNecessary()
        End Sub

        ''' <summary>
        ''' Clears the opening state and navigates before reporting the error, so the pane still
        ''' leaves its opening state when loading fails.
        ''' </summary>
        Private Sub OnExceptionWhileLoading(ex As Exception)
            IsOpening = False
            NavigateIfNecessary()
            Engine.Instance.HandleException(ex, "Excel Link Manager", True, Nothing)
        End Sub

        ''' <summary>
        ''' A failed refresh only reports the error; the current page stays as it is.
        ''' </summary>
        Private Sub OnExceptionWhileRefreshing(ex As Exception)
            Engine.Instance.HandleException(ex, "Excel Link Manager", True, Nothing)
        End Sub

        Private Sub Refreshed(size As Integer)
            NavigateIfNecessary()
        End Sub

        Private Sub OnLinksRemoved(links As IList(Of Repository.LinkWithAssociatedSlide))
            NavigateIfNecessary()
        End Sub


        ''' <summary>
        ''' Two cases. With no page, or the no-links page, and at least one link, it goes to the
        ''' update page. With any other page, including none, and no links, it goes to the no-links
        ''' page. For example, if the last link is removed while the update page shows, the second
        ''' branch applies. Otherwise the page stays. The repository is queried in each condition it
        ''' reaches.
        ''' </summary>
        Private Sub NavigateIfNecessary()
            If (CurrentPage Is Nothing OrElse CurrentPage.GetType() = GetType(NoLinksPageViewModel)) AndAlso _cachingLinkRepository.GetAllLinks().Any() Then
                _excelLinkManagerNavigationService.NavigateToUpdatePage()
            ElseIf CurrentPage?.GetType() <> GetType(NoLinksPageViewModel) AndAlso (Not _cachingLinkRepository.GetAllLinks().Any()) Then
                _excelLinkManagerNavigationService.NavigateNoLinksPage()
            End If
        End Sub

        Private Shared Sub DisplaySurvey()
            Dim switchBackSurveyViewModel As New SwitchBackSurvey.SwitchBackSurveyViewModel
            Dim switchBackWindow As New SwitchBackSurvey.SwitchBackWindow(switchBackSurveyViewModel)
            switchBackWindow.SaferShowDialogWithOwner
        End Sub

        ''' <summary>
        ''' The watcher reports changes for any presentation, so events for another presentation
        ''' object are ignored by reference comparison.
        ''' </summary>
        Private Sub OnPresentationViewTypeChanged(currentPresentation As MsPowerPoint.Presentation, from As MsPowerPoint.PpViewType, [to] As MsPowerPoint.PpViewType)
            If currentPresentation IsNot _presentation Then Return
            SetWrongViewOverlayVisibility([to])
        End Sub

        ''' <summary>
        ''' The overlay shows only when the view type is in this list. Nothing in the list is the
        ''' enum's default value, so a view type reported as that value also shows it.
        ''' </summary>
        Private Sub SetWrongViewOverlayVisibility(actualPptViewType As MsPowerPoint.PpViewType)
            Dim whiteListViewTypes As New List(Of MsPowerPoint.PpViewType) From {MsPowerPoint.PpViewType.ppViewSlideMaster,
                                                                                MsPowerPoint.PpViewType.ppViewMasterThumbnails,
                                                                                MsPowerPoint.PpViewType.ppViewHandoutMaster,
                                                                                MsPowerPoint.PpViewType.ppViewNotesMaster,
                                                                                MsPowerPoint.PpViewType.ppViewSlideSorter,
                                                                                MsPowerPoint.PpViewType.ppViewHandoutMaster,
                                                                                MsPowerPoint.PpViewType.ppViewNotesPage,
                                                                                Nothing}
            IsWrongViewOverlayVisible = whiteListViewTypes.Contains(actualPptViewType)
        End Sub

        ''' <summary>
        ''' Unsubscribes before removing the handlers. The repository and navigation service are
        ''' disposed first, even though their events are still attached at that point.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _cachingLinkRepository.Dispose()
            _excelLinkManagerNavigationService.Dispose()
            _openedExcelLinkManagers.Unsubscribe(Me)
            RemoveHandlers()
        End Sub

        ''' <summary>
        ''' The repository is updated with the single link first, so the lookup below searches the
        ''' refreshed link list.
        ''' </summary>
        Public Async Function NavigateToResolveView(link As Repository.LinkInformation) As Task
            Await _cachingLinkRepository.SetLinkInformation(New List(Of Repository.LinkInformation) From {link})
            ' Matches by reference against the link's UpdatedLink. If no entry matches, Nothing is
            ' passed to NavigateToResolvePage.
            Dim linkWithSlide As Repository.LinkWithAssociatedSlide = _cachingLinkRepository.GetAllLinks().FirstOrDefault(Function(linkAssociatedSlide) linkAssociatedSlide.LorviLinLink Is link.UpdatedLink)
            _excelLinkManagerNavigationService.NavigateToResolvePage(linkWithSlide)
        End Function

        ''' <summary>
        ''' The pane is hidden in all application windows before the survey opens. Tracking, the
        ''' setting write and the ribbon refresh follow after a 500 ms pause.
        ''' </summary>
        Private Async Function SwitchBackToUpdateAllAsync() As Task
            ExcelLinkManagerPaneHostForm.HidePaneInWindows(_application.Windows.ToList)
            DisplaySurvey()
            Await Task.Delay(500)
            StatsTracker.TrackSingleAction(LorviLinActions.ExcelLinkManagerSwitchBackSurveyClicked)
            _settings.ExcelLinkManagerReplacesUpdateAll = False
            ' Runs only after the setting is written, so the ribbon refresh happens once the
            ' setting is off.
            OfficeAddin.LorviLinRibbon.TryInvalidateRibbon()
            Engine.PowerPoint.TryLaunchContentUpdater()
        End Function
    End Class
End Namespace
