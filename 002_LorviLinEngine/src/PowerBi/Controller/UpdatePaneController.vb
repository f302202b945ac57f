' Bridges a browser-hosted update pane and the open PowerPoint presentation. JavaScript actions
' from the browser are routed by their type string to handlers that list visuals, select shapes,
' open the import window, ask the user to confirm, fetch tokens or run an update, and each handler
' settles its action with Resolve or Reject, often after async work started fire-and-forget. An
' update creates a cancellation source that it shares with the cancel path and pushes per-visual
' results into a long-polling queue that separate AWAIT_UPDATE_RESULT actions read. Dispose
' detaches the browser and event handlers, so later JavaScript calls do nothing.
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Threading
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Jsto
Imports LorviLin.Engine.Jsto.Wpf
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBi.Service
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Stats.Tracking

Namespace PowerBi.Controller
Public Class UpdatePaneController
    Implements IDisposable

    ''' <summary>
    ''' Raised when the pane reports it authenticated from the update view; the constructor routes
    ''' it to the authentication-change callback.
    ''' </summary>
    Public Event OnAuthenticationStatusChanged()

    Private ReadOnly _presentation As Presentation
    Private _browser As Browser

    Private ReadOnly _handleAuthenticationChange As Action
    Private ReadOnly _goToSourceHandler As Action(Of String)

    ''' <summary>
    ''' Filled through SendPayload while an update runs and read through UseAction on
    ''' AWAIT_UPDATE_RESULT, so results reach the browser by long polling instead of as one reply.
    ''' </summary>
    Private ReadOnly _updateResultsQueue As LongPollingQueue(Of ScreenshotResult)

    ''' <summary>
    ''' Created anew for each update run and reached by CancelOngoingUpdate, whose Cancel stops the
    ''' token passed to VisualUpdateService.
    ''' </summary>
    Private _updateCancelation As CancellationTokenSource
    Private ReadOnly _visualService As VisualService
    ''' <summary>
    ''' Set in HandleAction before the update task starts and cleared by the update's Finally block
    ''' or by CancelOngoingUpdate; cancellation is skipped while it is false.
    ''' </summary>
    Public IsUpdating As Boolean = False

    Public Sub New(presentation As Presentation, browser As Browser, handleAuthenticationChange As Action, goToSourceHandler As Action(Of String))
        _presentation = presentation
        _browser = browser

        _handleAuthenticationChange = handleAuthenticationChange
        _goToSourceHandler = goToSourceHandler
        _updateResultsQueue = New LongPollingQueue(Of ScreenshotResult)()
        _visualService = New VisualService(presentation)
        ' Dispose must remove this subscription, otherwise the browser keeps a reference to this
        ' controller and keeps routing actions to it.
        AddHandler _browser.JavaScriptAction, AddressOf HandleAction
        AddHandler OnAuthenticationStatusChanged, AddressOf CallAuthenticationChangeHandler
        ' Starts loading report URLs without waiting; the update and go-to-source paths await the
        ' same call again before they use URLs.
        ReportUrlService.PreloadReportsUrl().FireAndForget()
    End Sub

    Public Sub SendSignal(signal As BrowserSignal)
        ' The signal is sent as its string form, and nothing is sent once Dispose has cleared the
        ' browser.
        Me.ExecuteJavaScript(signal.ToString())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler _browser.JavaScriptAction, AddressOf HandleAction
        _browser = Nothing
        RemoveHandler OnAuthenticationStatusChanged, AddressOf CallAuthenticationChangeHandler
    End Sub

    ''' <summary>
    ''' Unknown action types match no case and are left without Resolve or Reject.
    ''' </summary>
    Private Sub HandleAction(action As JavaScriptAction)
        Select Case action.Type
            Case "@update/GET_VISUALS"
                action.Resolve(_visualService.GetVisuals())
                Exit Select
            Case "@update/GO_TO_VISUAL"
                GoToVisual(action)
                Exit Select
            Case "@import/OPEN_IMPORT_WINDOW"
                HandleOpenImportWindow(action)
                Exit Select
            Case "@update/WARN_OUT_OF_DATE_LIST"
                WarnOutOfDateList(action)
                Exit Select

            Case "@update/UPDATE_VISUALS"
                ' The flag is set synchronously, before the async update begins, so a
                ' CANCEL_UPDATE handled right afterwards sees an update in progress.
                IsUpdating = True
                HandleUpdateRequestAsync(action).FireAndForget()
                Exit Select

            Case "@auth/GET_TOKEN"
                TokenController.HandleTokenRequest(action).FireAndForget()
                Exit Select
            Case "@update/AUTHENTICATED_FROM_UPDATE"
                RaiseEvent OnAuthenticationStatusChanged()
                action.Resolve(Nothing)
                Exit Select

            Case "@update/AWAIT_UPDATE_RESULT"
                ' The action goes to the queue instead of being resolved here, and the queue
                ' answers it with update results.
                _updateResultsQueue.UseAction(action)
                Exit Select
            Case "@auth/GET_USER_DESCRIPTION"
                TokenController.GetUserDescription(action).FireAndForget()
                Exit Select
            Case "@update/GO_TO_SOURCE"
                FocusReportInImportWindow(action).FireAndForget()
                Exit Select
            Case "@dev/OPEN_DEV_TOOLS"
                action.Resolve(Nothing)
                Exit Select
            Case "@update/CANCEL_UPDATE"
                ' The user is asked first, and the reply tells the pane whether an update was
                ' actually canceled.
                Dim canceled = VerifyIntentAndCancel()
                action.Resolve(canceled)
                Exit Select
            Case "@update/OPEN_LINK"
                Dim linkToOpen = action.DecodePayload(Of String)
                Dim linkUri As Uri = Nothing
                ' Only absolute http, https or mailto URIs reach Process.Start, which opens them
                ' with the system's default handler; other input is ignored, but the action is
                ' still resolved so the pane is not left waiting.
                If Uri.TryCreate(linkToOpen, UriKind.Absolute, linkUri) AndAlso (linkUri.Scheme = Uri.UriSchemeHttp OrElse linkUri.Scheme = Uri.UriSchemeHttps OrElse linkUri.Scheme = Uri.UriSchemeMailto) Then
                    Process.Start(linkToOpen)
                End If
                action.Resolve(Nothing)
                Exit Select
        End Select
    End Sub

    Private Sub HandleOpenImportWindow(action As JavaScriptAction)
        ' Runs on the main-thread dispatcher because the import window is UI; the async lambda
        ' settles the action once opening finishes or fails.
        Engine.Instance.MainThreadDispatcher.InvokeAsync(Async Function()
                                                             Try
                                                                 Await PowerBiRibbon.Instance.OpenImportWindowAsync
                                                                 action.Resolve(Nothing)
                                                             Catch ex As Exception
                                                                 action.Reject(ex, Nothing)
                                                             End Try
                                                         End Function)
    End Sub

    Private Sub GoToVisual(action As JavaScriptAction)
        Try
            Dim visual = action.DecodePayload(Of GoToVisualPayload)
            ' The slide is found by its ID, which stays stable when slides move; its index is read
            ' only for navigation.
            Dim pptSlide = _presentation.Slides.FindBySlideID(visual.SlideId)
            Engine.PowerPoint.Application.ActiveWindow.View.GotoSlide(pptSlide.SlideIndex)
            ' If no shape has the requested ID, First throws, and the Catch logs the error and
            ' rejects the action.
            Dim shapes = pptSlide.Shapes.ToList().Where(Function(sh) sh.Id = visual.ShapeId)
            shapes.First().Select()
            action.Resolve(Nothing)
        Catch ex As Exception
            Log.Fatal("Error while selecting visual", ex, NameOf(GoToVisual))
            action.Reject(ex, Nothing)
        End Try
    End Sub

    Private Sub CallAuthenticationChangeHandler()
        _handleAuthenticationChange?.Invoke()
    End Sub

    Private Sub CallOnGoToSourceHandler(notifyUrl As String)
        _goToSourceHandler?.Invoke(notifyUrl)
    End Sub

    ''' <summary>
    ''' Runs before the payload is decoded or a token is fetched, so a missing or protected
    ''' presentation rejects the update early.
    ''' </summary>
    Private Shared Sub CheckUpdatePresentationStatus(presentation As Presentation)
        If presentation Is Nothing Then Throw New MissingPresentationException()
        If presentation.IsProtected Then Throw New ReadonlyPresentationException()
    End Sub

    ''' <summary>
    ''' Width and height are taken as separate maxima over the selected visuals: visuals of 800x300
    ''' and 400x600 give a 800x600 container. Max throws on an empty list, which rejects the update.
    ''' </summary>
    Private Function GetContainerSize(listOfVisualsToUpdate As List(Of VisualUpdatePayload)) As Size
        Dim width As Integer = listOfVisualsToUpdate.Max(Function(visual) CInt(visual.VisualConfiguration.Width))
        Dim height As Integer = listOfVisualsToUpdate.Max(Function(visual) CInt(visual.VisualConfiguration.Height))
        Dim containerSize = New Size(width, height)
        Return containerSize
    End Function

    Private Sub WarnOutOfDateList(action As JavaScriptAction)
        Dim userPromptService As IUserPromptService = NinjectHelpers.NinjectKernel.Get(Of IUserPromptService)()
        Dim warnOutOfDateWindowParameters =
                New UserWarningParameters(Messages.Instance.Jsto.WarnOutOfDateListTitle,
                                          Messages.Instance.Jsto.WarnOutOfDateListMessage).WithCustomConfirmButtonText(Messages.Instance.Jsto.WarnOutOfDateListRefresh).WithCustomCancelButtonText(Messages.Instance.Jsto.WarnOutOfDateListDismiss)

        Dim result = userPromptService.Warn(warnOutOfDateWindowParameters)

        ' Resolves true only when the user picked the refresh button.
        action.Resolve(result = Message.UserChoices.Confirmation)
    End Sub

    ''' <summary>
    ''' When the user chooses to continue, this returns False and leaves the update running.
    ''' </summary>
    Public Function VerifyIntentAndCancel() As Boolean
        Dim userPromptService As IUserPromptService = NinjectHelpers.NinjectKernel.Get(Of IUserPromptService)()
        Dim choice = userPromptService.Warn(
            New UserWarningParameters(Messages.Instance.Jsto.CancelConfirmTitle,
                                      Messages.Instance.Jsto.CancelConfirmWindowMessage).WithCustomConfirmButtonText(Messages.Instance.Jsto.CancelConfirmStopUpdate).WithCustomCancelButtonText(Messages.Instance.Jsto.CancelConfirmContinueUpdate))
        If choice <> Message.UserChoices.Confirmation Then
            Return False
        End If
        CancelOngoingUpdate()
        Return True
    End Function

    Private Sub CancelOngoingUpdate()
        ' Nothing happens when no update is flagged or no update has created a cancellation source
        ' yet.
        If Not IsUpdating OrElse _updateCancelation Is Nothing Then
            Return
        End If
        ' The flag is cleared here, so the pane sees the update as stopped even before
        ' ProcessAsync reacts to the token.
        If Not _updateCancelation.IsCancellationRequested Then _updateCancelation.Cancel()
        _updateCancelation.Dispose()
        IsUpdating = False
    End Sub

    Private Async Function HandleUpdateRequestAsync(action As JavaScriptAction) As Task
        Try
            Await ReportUrlService.PreloadReportsUrl()
            CheckUpdatePresentationStatus(_presentation)
            Dim updaterPayload = action.DecodePayload(Of UpdateVisualsPayload)
            ' If no token can be obtained, this throws into the Catch and the action is rejected
            ' before a cancellation source is created for this run.
            Dim powerBiToken = Await AuthenticationTokenService.GetPowerBiTokenAsync(AuthenticationTokenService.PowerBiScopes, TokenOptions.TryCacheOrThrow)
            _updateCancelation = New CancellationTokenSource()
            Dim cancellationToken As CancellationToken = _updateCancelation.Token
            ' Using disposes the screenshot service even when ProcessAsync throws or is canceled.
            Using screenshotService As IScreenshotService = ScreenshotServiceFactory.GetScreenshotService(GetContainerSize(updaterPayload.SelectedVisuals))
                Dim updater = New VisualUpdateService(_presentation, New ShapeServiceFactory(), updaterPayload.SelectedVisuals, screenshotService, powerBiToken, cancellationToken)
                ' Each result is pushed into the queue as it is produced, where
                ' AWAIT_UPDATE_RESULT actions pick it up.
                Await updater.ProcessAsync(AddressOf _updateResultsQueue.SendPayload)
            End Using
            ' Statistics are recorded only after a completed update whose payload says filters
            ' were edited.
            If updaterPayload.EditingFilters Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTEditPbiFilters, New EditFiltersStatsMetadata(updaterPayload.HasUnselectedVisuals))
            End If
            action.Resolve(Nothing)
        Catch ex As Exception
            action.Reject(ex, Nothing)
        Finally
            ' Runs on every exit path; the ?. covers a failure before any cancellation source has
            ' ever been created.
            IsUpdating = False
            _updateCancelation?.Dispose()
        End Try
    End Function

    Private Sub ExecuteJavaScript(code As String)
        _browser?.ExecuteJavaScript(code)
    End Sub

    Private Async Function FocusReportInImportWindow(action As JavaScriptAction) As Task
        Try
            Dim updaterPayload = action.DecodePayload(Of GoToSourcePayload)
            Await ReportUrlService.PreloadReportsUrl()
            Dim workspaceApiUrl As String = Await ReportUrlService.GetWorkspaceForReport(updaterPayload.ReportId)
            ' With report r1 and page p2, this gives the workspace URL followed by
            ' /reports/r1/page/p2.
            Dim workspaceUrl As String = $"{workspaceApiUrl}/reports/{updaterPayload.ReportId}/page/{updaterPayload.PageName}"
            ' The import window is opened and awaited before the go-to-source callback receives
            ' the URL.
            Await PowerBiRibbon.Instance.OpenImportWindowAsync()
            CallOnGoToSourceHandler(workspaceUrl)
            action.Resolve(Nothing)
        Catch ex As Exception
            action.Reject(ex, Nothing)
        End Try
    End Function
End Class
End Namespace
