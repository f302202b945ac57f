Imports Xilium.CefGlue

Namespace Jsto
''' <summary> CefApp implementation. Used to configure CEF. </summary>
Public Class JstoApp
    Inherits CefApp

    ''' <inheritdoc/>
    Protected Overrides Sub OnBeforeCommandLineProcessing(processType As String, commandLine As CefCommandLine)
        MyBase.OnBeforeCommandLineProcessing(processType, commandLine)

        ' Added for every process type, since processType is never checked, so no process keeps
        ' GPU shader cache on disk.
        commandLine.AppendSwitch("disable-gpu-shader-disk-cache")
    End Sub

End Class
End Namespace
