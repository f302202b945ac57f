Imports System.Drawing

Namespace PowerBi.Service
''' <summary>
''' Makes the screenshot service of an import window or an update: its browser is sized for the
''' largest visual to capture (an empty size takes the service's default), and its timings go to
''' the log's additional info.
''' </summary>
Friend NotInheritable Class ScreenshotServiceFactory
    Private Sub New()
    End Sub

    Public Shared Function GetScreenshotService(size As Size) As IScreenshotService
        Return New ScreenshotServiceWithLogger(size)
    End Function
End Class
End Namespace
