Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.Tools

Namespace Jsto.Binaries
''' <summary>
''' What the update server needs to pick the Chromium package for this machine: who asks, the CEF
''' version this build expects and the process bitness ("x64" or "x86").
''' </summary>
<SerializedIn("Chromium update endpoint", Method.JSON, "encrypted in the request")>
Friend Class ChromiumRequirements
    Public ReadOnly Property UserInfo As UserInfo
    Public ReadOnly Property Version As String
    Public ReadOnly Property Platform As String

    Public Sub New(userInfo As UserInfo, version As String, platform As String)
        Me.UserInfo = userInfo
        Me.Version = version
        Me.Platform = platform
    End Sub
End Class
End Namespace
