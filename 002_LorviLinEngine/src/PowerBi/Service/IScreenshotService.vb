' Loads a report and captures a visual as an update result, with PageLoaded as a task for page
' loading; callers must dispose the service when done.
Imports LorviLin.Engine.PowerBi.Model

Namespace PowerBi.Service
    Public Interface IScreenshotService
        Inherits IDisposable

        ReadOnly Property PageLoaded As Task

        Function Reload() As Task

        ''' <summary>
        ''' When omitted, the token type is Aad and changes is Nothing.
        ''' </summary>
        Function LoadAndCaptureVisualAsync(type As String, config As ConfigurationConstructor, filters As Object, accessToken As String, Optional tokenType As TokenType = TokenType.Aad, Optional changes As Object = Nothing) As Task(Of VisualUpdateResult)
        Sub ShouldReload(reportId As String)
    End Interface
End Namespace
