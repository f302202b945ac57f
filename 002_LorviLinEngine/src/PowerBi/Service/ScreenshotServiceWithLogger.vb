' Times the screenshot service's request, render and stable-wait steps with stopwatches and logs
' each duration as a JSON timer entry. Each entry carries the engine id and the id of the latest
' screenshot request, which GetScreenshotPayload generates and stores in a field so later timer
' logs can be matched to that request. A separate stopwatch starts in the constructor and is
' logged once PageLoaded completes.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization

Namespace PowerBi.Service
    Friend Class ScreenshotServiceWithLogger
        Inherits ScreenshotService

        Private ReadOnly _pageTimer As Stopwatch
        ''' <summary>
        ''' Holds the id from the most recent payload; timer entries logged before any payload is
        ''' built carry Nothing here.
        ''' </summary>
        Private _screenshotId As String

        Friend Sub New(Optional size As Size = Nothing)
            MyBase.New(size)

            _pageTimer = Stopwatch.StartNew()
            ' Not awaited, so construction returns at once and the page-setup time is logged
            ' whenever PageLoaded completes.
            LogSetupTime().FireAndForget
        End Sub

        Protected Overrides Function GetScreenshotPayload(type As String, config As Model.ConfigurationConstructor, filters As Object, accessToken As String, tokenType As Model.TokenType, changes As Object) As Model.ScreenshotPayload
            Dim payload = MyBase.GetScreenshotPayload(type, config, filters, accessToken, tokenType, changes)

            ' A fresh id is stored for each payload, and the timer entries written after it use
            ' that id.
            payload.ScreenshotId = GenerateScreenshotRequestGuid()
            payload.EngineId = Engine.Id

            Return payload
        End Function

        Private Function GenerateScreenshotRequestGuid() As String
            _screenshotId = Guid.NewGuid().ToString()
            Return _screenshotId
        End Function

        Private Sub LogTimer(operation As String, watch As Stopwatch)
            ' Reads _screenshotId at the moment of logging, not when the stopwatch started.
            Dim payload = New TimerLogPayload(Engine.Id, _screenshotId, operation, watch.ElapsedMilliseconds)
            Dim message = JavaScriptSerializer.SerializeToJavaScriptJson(payload)

            Log.AdditionalInfo($"[PBI:Screenshot] [TIMER LOG] {message}")
        End Sub
        
        Public Overrides Async Function LoadAndCaptureVisualAsync(type As String, config As Model.ConfigurationConstructor, filters As Object, accessToken As String, Optional tokenType As Model.TokenType = Model.TokenType.Aad, Optional changes As Object = Nothing) As Task(Of Model.VisualUpdateResult)
            Dim watch As Stopwatch
            watch = Stopwatch.StartNew()
            ' The Finally block logs the duration even when the base call throws, so failed
            ' requests are timed too.
            Try
                Return Await MyBase.LoadAndCaptureVisualAsync(type, config, filters, accessToken, tokenType, changes)

            Finally
                watch.Stop()
                LogTimer("vb:request", watch)
            End Try
        End Function

        Protected Overrides Async Function RenderVisualAsync(payload As Model.ScreenshotPayload) As Task(Of Model.VisualStateChanges)
            Dim watch As Stopwatch
            watch = Stopwatch.StartNew()
            Try
                Return Await MyBase.RenderVisualAsync(payload)

            Finally
                watch.Stop()
                LogTimer("vb:render", watch)
            End Try
        End Function

        Protected Overrides Async Function WaitForStableVisualAsync() As Task
            Dim watch As Stopwatch
            watch = Stopwatch.StartNew()
            Try
                Await MyBase.WaitForStableVisualAsync()

            Finally
                watch.Stop()
                LogTimer("vb:wait-stable", watch)
            End Try
        End Function

        Private Async Function LogSetupTime() As Task
            ' Suspends until the base class signals page load; the stopwatch running since
            ' construction then measures setup time.
            Await PageLoaded
            _pageTimer.Stop()

            LogTimer("vb:page-setup", _pageTimer)
        End Function
    End Class
End Namespace
