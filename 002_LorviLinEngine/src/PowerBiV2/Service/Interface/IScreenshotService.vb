' Captures a visual from a screenshot payload with a cancellation token, reloads the capture, and
' invalidates a report by id.
Imports LorviLin.Engine.PowerBiV2.Model
Imports System.Threading

Namespace PowerBiV2.Service.Interface
    Public Interface IScreenshotService
        Sub InvalidateReport(reportId As String)

        Function CaptureVisualAsync(params As ScreenshotPayload, token As CancellationToken) As Task(Of ScreenshotResult)
        Function ReloadAsync() As Task

    End Interface
End Namespace
