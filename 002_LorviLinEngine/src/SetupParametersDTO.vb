''' <summary>
''' The body of a setup generation request: the setup's configuration, the licence or account it
''' is made for (one of the two is empty), the customization branch and the licence token.
''' </summary>
Public Class SetupParametersDTO
    Public ReadOnly Property Version As String
    Public ReadOnly Property WithMonitoringService As Boolean
    Public ReadOnly Property WithUpdateService As Boolean
    Public ReadOnly Property KeepExistingConfig As Boolean
    Public ReadOnly Property Certificate As String
    Public ReadOnly Property LicenseId As String
    Public ReadOnly Property AccountId As String
    Public ReadOnly Property BranchName As String
    Public ReadOnly Property LicenseAuthToken As String

    Public Sub New(configuration As SetupConfiguration, licenseId As String, accountId As String, branchName As String, licenseAuthToken As String)
        Version = configuration.Version
        WithMonitoringService = configuration.WithMonitoringService
        WithUpdateService = configuration.WithUpdateService
        KeepExistingConfig = configuration.KeepExistingConfig
        Certificate = configuration.Certificate
        Me.LicenseId = licenseId
        Me.AccountId = accountId
        Me.BranchName = branchName
        Me.LicenseAuthToken = licenseAuthToken
    End Sub
End Class
