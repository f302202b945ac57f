''' <summary>
''' What an integrator asks a generated setup to hold: the add-in version, the services it
''' installs, whether it keeps the installed configuration, and the certificate it is signed for.
''' </summary>
Public Class SetupConfiguration
    Public ReadOnly Property Version As String
    Public ReadOnly Property WithMonitoringService As Boolean
    Public ReadOnly Property WithUpdateService As Boolean
    Public ReadOnly Property KeepExistingConfig As Boolean
    Public ReadOnly Property Certificate As String

    Public Sub New(version As String, withMonitoringService As Boolean, withUpdateService As Boolean, keepExistingConfig As Boolean, certificate As String)
        Me.Version = version
        Me.WithMonitoringService = withMonitoringService
        Me.WithUpdateService = withUpdateService
        Me.KeepExistingConfig = keepExistingConfig
        Me.Certificate = certificate
    End Sub
End Class
