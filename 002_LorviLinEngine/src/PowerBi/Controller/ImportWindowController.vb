' Bridges the import web page hosted in PowerPoint to the add-in: JavaScript actions arrive in
' HandleJavaScriptAction, are dispatched by type, and are resolved or rejected back to the page,
' while RaiseJavaScriptEvent pushes script the other way. Visual imports are checked against the
' active slide and presentation first, then queued with their target in a SequentialExecuter whose
' handler, HandleScreenshotRequest, fetches a Power BI token and inserts the visual. PageLoaded
' completes once the page reports it has rendered. After the first queued import finishes, whether
' it succeeded or not, the update pane is opened once.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.ErrorHandling
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Jsto
Imports LorviLin.Engine.Jsto.Wpf
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBi.Service
Imports LorviLin.Engine.PowerBi.Service.Import
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerBi.Controller
Public Class ImportWindowController
    Implements IJstoController, IDisposable
    Private Const LoginEventName As String = "@auth/POWERBI_LOGIN"
    Private ReadOnly _visualInsertionService As VisualInsertionService
    ''' <summary>
    ''' Set by the first finished import so the update pane is opened at most once per controller.
    ''' </summary>
    Private _atLeastOneImportDone As Boolean = False
    Private ReadOnly _concurrentImport As SequentialExecuter(Of ImportRequest)
    Private ReadOnly _screenshotService As IScreenshotService

    Private ReadOnly _importTargetFactory As ImportTargetFactory

    Public Event RaiseJavaScriptEvent As IJstoController.RaiseJavaScriptEventEventHandler Implements IJstoController.RaiseJavaScriptEvent
    Private ReadOnly _pageLoadedTaskSource As TaskCompletionSource(Of Object)

    Public ReadOnly Property PageLoaded As Task
        Get
            Return _pageLoadedTaskSource.Task
        End Get
    End Property

    Public Sub New(importTargetFactory As ImportTargetFactory, screenshotService As IScreenshotService, visualInsertionService As VisualInsertionService)
        _importTargetFactory = importTargetFactory
        _screenshotService = screenshotService
        _visualInsertionService = visualInsertionService
        _concurrentImport = New SequentialExecuter(Of ImportRequest)(AddressOf HandleScreenshotRequest)
        _pageLoadedTaskSource = New TaskCompletionSource(Of Object)
    End Sub

    Public Sub NotifyAuthenticationFromClient()
        RaiseEvent RaiseJavaScriptEvent($"window.dispatchEvent(new CustomEvent('{LoginEventName}'))", "", 0)
    End Sub

    Public Sub NotifyGoToSource(notifyUrl As String)
        ' For notifyUrl "abc" this yields "/#/import/abc", a hash route inside the page.
        Dim path As String = $"/#/{"import"}/{notifyUrl}"
        Dim routeChangeScript As String = $"window.location.href ='{path}'"
        RaiseEvent RaiseJavaScriptEvent(routeChangeScript, "", 0)
    End Sub

    Public Sub HandleJavaScriptAction(action As JavaScriptAction) Implements IJstoController.HandleJavaScriptAction
        Try
            Select Case action.Type
                Case "@import/APP_RENDERED"
                    ' SetResult throws if the task is already completed, so repeated render
                    ' notifications are ignored here instead of being rejected.
                    If _pageLoadedTaskSource.Task.IsCompleted Then Return
                    _pageLoadedTaskSource.SetResult(Nothing)
                Case "@import/IMPORT_VISUAL"
                    ' Both checks throw before anything is queued, so the catch below rejects the
                    ' action and nothing is inserted.
                    EnsureSelectedSlide()
                    CheckActivePresentationStatus()
                    ' The import target is obtained now, when the action arrives, not when the
                    ' queued request later runs.
                    _concurrentImport.AddAction(New ImportRequest(action, _importTargetFactory.CaptureOrReuse()))
                    ' Not awaited; a failed insertion is rejected inside HandleScreenshotRequest,
                    ' not by the catch in this method.
                    _concurrentImport.ExecuteAll().FireAndForget()
                Case "@import/NOTIFY_REPORT_CHANGE"
                    _screenshotService.ShouldReload(action.DecodePayload(Of String)())
                Case "@auth/GET_TOKEN"
                    TokenController.HandleTokenRequest(action).FireAndForget()
                Case "@auth/DISCONNECT"
                    TokenController.HandleDisconnect(action).FireAndForget()
                Case "@update/OPEN_LINK"
                    Dim link As String = action.DecodePayload(Of String)()
                    Dim linkUri As Uri = Nothing
                    ' Accepts only absolute http or https URIs; null, relative or other-scheme
                    ' links throw and are rejected through the catch.
                    If link Is Nothing OrElse Not Uri.TryCreate(link, UriKind.Absolute, linkUri) OrElse
                       (linkUri.Scheme <> Uri.UriSchemeHttp AndAlso linkUri.Scheme <> Uri.UriSchemeHttps) Then
                        Throw New ArgumentException("Only http and https links can be opened.")
                    End If
                    Process.Start(linkUri.AbsoluteUri)
                    action.Resolve(Nothing)
                Case Else
            End Select
        Catch ex As Exception
            Log.Fatal($"{ex.GetType()}", ex)
            action.Reject(ex)
        End Try
    End Sub

    Private Sub OpenUpdatePaneIfNeeded()
        If _atLeastOneImportDone Then Return
        _atLeastOneImportDone = True
        PowerBiRibbon.Instance.OpenUpdatePane()
    End Sub

    Private Shared Sub EnsureSelectedSlide()
        Dim slidesOrNothing As Microsoft.Office.Interop.PowerPoint.SlideRange = Tools.ToolsPpt.GetActiveSlidesOrNothing(Engine.PowerPoint.Application)
        ' SlideRange indexing is 1-based, so item 1 is the first selected slide.
        If slidesOrNothing Is Nothing OrElse slidesOrNothing(1) Is Nothing Then Throw New NoSlideSelectedException()
    End Sub

    Private Shared Sub CheckActivePresentationStatus()
        Dim pres As Microsoft.Office.Interop.PowerPoint.Presentation = Engine.PowerPoint.Application.TryGetActivePresentation()
        If pres Is Nothing Then Throw New MissingPresentationException()
        If pres.IsProtected() Then Throw New ReadonlyPresentationException()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _visualInsertionService.Dispose()
    End Sub

    ''' <summary>
    ''' Handler run by the SequentialExecuter for each queued request; failures are reported on the
    ''' request's own action rather than thrown.
    ''' </summary>
    Private Async Function HandleScreenshotRequest(request As ImportRequest) As Task
        Dim action As JavaScriptAction = request.Action

        Try
            Dim visualData As VisualScreenshotData = action.DecodePayload(Of VisualScreenshotData)()

            Dim token As String = Await AuthenticationTokenService.GetPowerBiTokenAsync(AuthenticationTokenService.PowerBiScopes, Common.Enums.TokenOptions.Any)

            Await _visualInsertionService.InsertVisualAsync(request.Target, visualData, token)
            action.Resolve("screenshot successfully inserted")
        Catch ex As Exception
            Log.Error("Failed to insert visual", ex)
            action.Reject(ex)
        End Try

        ' Runs after both success and failure, so a failed import still counts as the first one.
        OpenUpdatePaneIfNeeded()
    End Function

End Class
End Namespace
