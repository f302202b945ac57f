' Drives a browser screenshot page to render a Power BI visual and return it as a bitmap. The
' constructor creates the engine and subscribes to page actions. A PAGE_LOAD action turns off
' animations and completes PageLoaded, which Reload awaits. LoadAndCaptureVisualAsync passes the
' payload to the page as an encoded load call, waits for a result or error action through a
' temporary handler, waits for rendering to go idle, and crops the capture at the offset that
' GET_VISUAL_OFFSET last measured. Any failure or timeout reloads the page before the exception is
' rethrown.
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.Jsto
Imports System.Drawing
Imports System.Web
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Jsto.Screenshot
Imports LorviLin.Engine.JstoV2.Exceptions

Namespace PowerBi.Service

    Friend Class ScreenshotService
        Implements IScreenshotService


        Protected ReadOnly Engine As IScreenshotEngine


        Private Const InstanceName As String = "PBI:Screenshot"

        ''' <summary>
        ''' Runs in every frame once the page loads. It sets CSS animations to zero length, so the
        ''' idle wait and the captures see finished frames rather than states partway through an
        ''' animation.
        ''' </summary>
        Private Const DisableAnimationSnippet As String = "
            const styleElement = document.createElement('style');
            styleElement.innerText = `
                *, ::before, ::after {
                    animation-duration: 0s !important;
                }
            `;
            document.body.appendChild(styleElement);
        "


        Private Shared ReadOnly DefaultSize As New Size(100, 100)
        Private Shared ReadOnly ScreenshotUrl As String = "https://lorvilin-jsto/screenshot"
        ''' <summary>
        ''' A Shared ReadOnly initializer runs once per type initialization, so the timeout is read
        ''' a single time and later changes to the setting are not picked up.
        ''' </summary>
        Private Shared ReadOnly MaxWaitTimeInSeconds As Integer = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PowerBITimeout
        ''' <summary>
        ''' Opaque pure green. GetVisualOffset looks for a pixel equal to exactly this ARGB value,
        ''' so any other shade is not treated as the visual area.
        ''' </summary>
        Private Shared ReadOnly GreenBackground As Color = Color.FromArgb(255, 0, 255, 0)
        ''' <summary>
        ''' Replaced on every Reload, so PageLoaded reflects only the current page instance. A task
        ''' obtained earlier that is still pending is not completed by later loads.
        ''' </summary>
        Private _pageLoadedTaskSource As TaskCompletionSource(Of Object)
        ''' <summary>
        ''' Written by GetVisualOffset and read when cropping. Until an offset has been measured,
        ''' captures start at the top-left corner.
        ''' </summary>
        Private _offset As New Point(0, 0)


        Public ReadOnly Property PageLoaded As Task Implements IScreenshotService.PageLoaded
            Get
                Return _pageLoadedTaskSource.Task
            End Get
        End Property


        Friend Sub New(Optional size As Size = Nothing)
            ' Size is a structure, so comparing it with Nothing tests for the default 0×0 value.
            ' An omitted or empty size falls back to 100×100.
            If size = Nothing Then size = DefaultSize
            Me.Engine = New ScreenshotEngine(ScreenshotUrl, size, InstanceName)
            AddHandler Me.Engine.JavaScriptAction, AddressOf HandleJavaScriptAction
            _pageLoadedTaskSource = New TaskCompletionSource(Of Object)()
        End Sub


        Public Sub ShouldReload(reportId As String) Implements IScreenshotService.ShouldReload
            ' Encoding the id as a JavaScript string keeps any quotes or backslashes in it from
            ' ending the literal early.
            Me.Engine.ExecuteJavaScript($"shouldReload(""{HttpUtility.JavaScriptStringEncode(reportId)}"")")
        End Sub

        Protected Overridable Function GetScreenshotPayload(type As String, config As ConfigurationConstructor, filters As Object, accessToken As String, tokenType As TokenType, changes As Object) As ScreenshotPayload
            Return New ScreenshotPayload(type, config, filters, accessToken, tokenType, changes)

        End Function

        Private Sub SendConfigToScreenshotPage(payload As ScreenshotPayload)
            ' The JSON is UTF-8 encoded and then URL-safe base64 encoded, so it fits inside the
            ' double-quoted argument without further escaping.
            Dim jsonConfig = Serialization.JavaScriptSerializer.SerializeToJavaScriptJson(payload)
            Dim configEncoded = Encoders.Base64Encoder.UrlSafeEncode(System.Text.Encoding.UTF8.GetBytes(jsonConfig))
            Me.Engine.ExecuteJavaScript($"load(""{CStr(configEncoded)}"")")
        End Sub

        Private Sub HandleJavaScriptAction(action As JavaScriptAction)
            Select Case action.Type
                Case "@screenshot/PAGE_LOAD"
                    Me.Engine.ExecuteInAllFrames(DisableAnimationSnippet)
                    ' SetResult throws if this source is already complete, so a second PAGE_LOAD
                    ' raises an exception here unless Reload has installed a new source in
                    ' between.
                    _pageLoadedTaskSource.SetResult(Nothing)

                Case "@screenshot/GET_VISUAL_OFFSET"
                    ' Started without awaiting, so the event handler returns at once. The page
                    ' receives its answer when the task resolves the action.
                    GetVisualOffset(action).FireAndForget()

                Case "@screenshot/SET_BROWSER_SIZE"
                    SetBrowserSize(action)
            End Select
        End Sub

        ''' <summary>
        ''' Each render gets its own closure over its own completion source. The TrySet calls ignore
        ''' any result or error after the first, and both cases acknowledge the page. Other action
        ''' types are left to the constructor's handler.
        ''' </summary>
        Private Function HandleRenderingEvents(tcs As TaskCompletionSource(Of VisualStateChanges)) As IScreenshotEngine.JavaScriptActionEventHandler
            Return Sub(action As JavaScriptAction)
                       Select Case action.Type
                           Case "@screenshot/SCREENSHOT_AVAILABLE"
                               Dim visualStateChanges = action.DecodePayload(Of VisualStateChanges)()
                               Call tcs.TrySetResult(visualStateChanges)
                               Call action.Resolve()
                           Case "@screenshot/SCREENSHOT_ERROR"
                               ' Fail screenshot task with an exception derived from the error code
                               Dim errorException = GetExceptionFromScreenshotError(action)
                               Call tcs.TrySetException(errorException)
                               Call action.Resolve()
                       End Select
                   End Sub
        End Function

        ''' <summary>
        ''' Maps the page's error codes to typed exceptions, and unknown codes become a plain
        ''' RenderingException. If the payload cannot be decoded, the method returns an exception
        ''' carrying the decode message instead of throwing.
        ''' </summary>
        Private Shared Function GetExceptionFromScreenshotError(action As JavaScriptAction) As Exception
            Try
                Dim screenshotError = action.DecodePayload(Of String)()
                Select Case screenshotError
                    Case "VISUAL_NOT_FOUND"
                        Return New VisualNotFoundException()
                    Case "PAGE_NOT_FOUND"
                        Return New PageNotFoundException()
                    Case "INACCESSIBLE_REPORT"
                        Return New InaccessibleReportException()
                    Case "INAPPLICABLE_BOOKMARK"
                        Return New InapplicableBookmarkException()
                    Case Else
                        Return New RenderingException()
                End Select
            Catch ex As Exception
                Log.Fatal("Error payload from screenshot page could not be decoded", ex)
                Return New RenderingException(ex.Message)
            End Try
        End Function


        Private Sub SetBrowserSize(action As JavaScriptAction)
            Dim size As PageSize = action.DecodePayload(Of PageSize)()
            ' The engine is resized before the action is resolved, so the page continues only
            ' after the viewport matches the size it asked for.
            Me.Engine.Resize(New Size(size.Width, size.Height))
            action.Resolve()
        End Sub

        Public Sub Dispose() Implements IScreenshotService.Dispose
            ' The handler is detached before teardown, so no page action reaches this instance
            ' while the engine is being disposed or afterwards.
            RemoveHandler Me.Engine.JavaScriptAction, AddressOf HandleJavaScriptAction
            Me.Engine.Dispose()
        End Sub

        Public Async Function Reload() As Task Implements IScreenshotService.Reload
            Log.Info("Reloading screenshot process")
            Me.Engine.Reload()
            ' Awaiting PageLoaded against the new source means Reload returns once the reloaded
            ' page reports PAGE_LOAD.
            _pageLoadedTaskSource = New TaskCompletionSource(Of Object)()
            Await Me.PageLoaded
        End Function

        Public Overridable Async Function LoadAndCaptureVisualAsync(type As String, config As ConfigurationConstructor, filters As Object, accessToken As String,
                                                 Optional tokenType As TokenType = TokenType.Aad, Optional changes As Object = Nothing) As Task(Of VisualUpdateResult) Implements IScreenshotService.LoadAndCaptureVisualAsync
            Dim result As VisualUpdateResult = Nothing
            Dim capturedException As Exception = Nothing
            Try
                ' The configured number of seconds bounds the whole render and capture, not each
                ' step separately.
                result = Await LoadAndCaptureVisualWithoutTimeoutAsync(type, config, filters, accessToken, tokenType, changes).TimeoutAfterAsync(TimeSpan.FromSeconds(MaxWaitTimeInSeconds))
            Catch ex As Exception
                Log.Fatal($"{NameOf(ScreenshotService)}, {NameOf(LoadAndCaptureVisualAsync)}", ex)
                capturedException = ex
            End Try
            ' Visual Basic does not allow Await inside a Catch block, so the exception is kept and
            ' handled here, where the reload can be awaited.
            If capturedException IsNot Nothing Then
                Await Me.Reload()
                If result IsNot Nothing Then result.Dispose()
                Throw capturedException
            End If
            Return result
        End Function

        Private Async Function LoadAndCaptureVisualWithoutTimeoutAsync(type As String, config As ConfigurationConstructor, filters As Object, accessToken As String,
                                                 Optional tokenType As TokenType = TokenType.Aad, Optional changes As Object = Nothing) As Task(Of VisualUpdateResult)
            Dim screenshotPayload As ScreenshotPayload = GetScreenshotPayload(type, config, filters, accessToken, tokenType, changes)
            Dim visualStateChanges As VisualStateChanges = Await Me.RenderVisualAsync(screenshotPayload)
            Await Me.WaitForStableVisualAsync()
            ' The crop starts at the measured offset and uses the requested size. For example, an
            ' offset of (12, 30) with a 400×300 config captures x 12–411 and y 30–329.
            Dim screenshot As Bitmap = Me.Engine.GetScreenshot(New Rectangle(_offset.X, _offset.Y, CInt(config.Width), CInt(config.Height)))
            Log.Info("Screenshot taken")
            Return New VisualUpdateResult(screenshot, visualStateChanges)
        End Function

        Protected Overridable Async Function RenderVisualAsync(payload As ScreenshotPayload) As Task(Of VisualStateChanges)
            SendConfigToScreenshotPage(payload)
            Return Await WhenReportRenderedAsync()
        End Function

        Protected Overridable Async Function WaitForStableVisualAsync() As Task
            Await Me.Engine.WaitUntilRenderingIdleAsync()
        End Function

        Private Async Function WhenReportRenderedAsync() As Task(Of VisualStateChanges)
            Dim tcs As New TaskCompletionSource(Of VisualStateChanges)
            Dim javaScriptActionHandler = HandleRenderingEvents(tcs)
            ' The Finally block removes this handler whether the await succeeds or fails, so
            ' handlers do not build up across captures.
            AddHandler Me.Engine.JavaScriptAction, javaScriptActionHandler
            Try
                Return Await tcs.Task
            Finally
                RemoveHandler Me.Engine.JavaScriptAction, javaScriptActionHandler
            End Try
        End Function

        ''' <summary>
        ''' Scans the middle column downward from the top and the middle row rightward from the left
        ''' for the first green pixel, and those counts become the offset. For example, in an
        ''' 800×600 capture it scans column 400 and row 300; green first at y=40 and x=25 gives an
        ''' offset of (25, 40). If no green pixel is found, the margin equals the full height or
        ''' width.
        ''' </summary>
        Private Async Function GetVisualOffset(action As JavaScriptAction) As Task

            Await Me.Engine.WaitUntilRenderingIdleAsync()
            Using screenshot As Bitmap = Me.Engine.GetScreenshot()
                Dim middleColumnToEvaluate As Integer = Convert.ToInt32(screenshot.Width / 2)
                Dim visualsGroupHeight = screenshot.Height
                Dim topMargin = 0
                While topMargin < visualsGroupHeight AndAlso Not screenshot.GetPixel(middleColumnToEvaluate, topMargin).Equals(GreenBackground)
                    topMargin += 1
                End While

                Dim middleRowToEvaluate As Integer = Convert.ToInt32(screenshot.Height / 2)
                Dim visualsGroupWidth = screenshot.Width
                Dim leftMargin = 0
                While leftMargin < visualsGroupWidth AndAlso Not screenshot.GetPixel(leftMargin, middleRowToEvaluate).Equals(GreenBackground)
                    leftMargin += 1
                End While
                _offset = New Point(leftMargin, topMargin)

                ' The same offset is also sent back to the page as an object with X and Y
                ' properties.
                action.Resolve(New With {.X = leftMargin, .Y = topMargin})
            End Using
        End Function

    End Class

End Namespace
