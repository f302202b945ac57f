Imports LorviLin.Common.Config
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Stats.Tracking

Namespace Tools
    ''' <summary>
    ''' Who runs this copy: client code, machine code, licence mail and the machine's description.
    ''' Sent to the licence, update and customization servers and used by the usage statistics.
    ''' One instance is shared (GetCurrentInstance) until CloseInstance, which is called when a new
    ''' licence is saved so the next reader sees its mail.
    ''' </summary>
    Public Class UserInfo
        Implements IUserInfoForStats

        Private Shared ReadOnly InstanceLock As New Object
        Private Shared _currentInstance As UserInfo

        Public Property CodeClient As String Implements IUserInfoForStats.CodeClient
        Public Property CodeMachine As String Implements IUserInfoForStats.CodeMachine
        Public Property Mail As String Implements IUserInfoForStats.Mail
        Public Property MailOrigin As EmailOrigin = EmailOrigin.Unknown
        Public Property UsageStatisticsDeactivated As Boolean Implements IUserInfoForStats.UsageStatisticsDeactivated
        Public Property ComputerName As String Implements IUserInfoForStats.ComputerName
        Public Property OSDomain As String Implements IUserInfoForStats.OSDomain
        Public Property OSUser As String Implements IUserInfoForStats.OSUser
        Public Property OSVersion As String Implements IUserInfoForStats.OSVersion
        Public Property OfficeVersion As String Implements IUserInfoForStats.OfficeVersion
        Public Property LorviLinVersion As String Implements IUserInfoForStats.LorviLinVersion
        Public Property LorviLinSetupVersion As String Implements IUserInfoForStats.LorviLinSetupVersion

        ''' <summary>
        ''' The shared instance, built on first use.
        ''' </summary>
        Public Shared Function GetCurrentInstance() As UserInfo
            SyncLock InstanceLock
                If _currentInstance Is Nothing Then
                    _currentInstance = CreateInstance(False)
                End If
                Return _currentInstance
            End SyncLock
        End Function

        ''' <summary>
        ''' Forgets the shared instance; the next GetCurrentInstance reads the licence again.
        ''' </summary>
        Public Shared Sub CloseInstance()
            SyncLock InstanceLock
                _currentInstance = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Builds a new instance from the stored licence, the client settings and this machine.
        ''' </summary>
        ''' <param name="forceLoadLicenseFromRegistry">reads the licence from the registry rather
        ''' than from the licence cache</param>
        Public Shared Function CreateInstance(forceLoadLicenseFromRegistry As Boolean) As UserInfo
            Dim domainAndUser = GetDomainAndUser()
            Dim info As New UserInfo With {
                .ComputerName = Environment.MachineName,
                .OSDomain = domainAndUser.Item1,
                .OSUser = domainAndUser.Item2,
                .OSVersion = Environment.OSVersion.VersionString,
                .OfficeVersion = GetHostVersion(),
                .LorviLinVersion = VersionHelper.GetCurrentVersion().ToString(),
                .LorviLinSetupVersion = RegistryLocations.GetSetupVersion(),
                .CodeMachine = CryptoLicenseWrapper.GetMachineCode()
            }
            info.CodeClient = TryGet(Function() Config.ClientSettings.ClientSettingsHelper.GetClientCode())

            ' A forced read refreshes the licence cache that GetUserMail and IsOptionActive read.
            LicensingSystem.GetLicense(forceLoadLicenseFromRegistry)
            Dim userMail = LicensingSystem.GetUserMail()
            info.Mail = userMail.Address
            info.MailOrigin = userMail.Origin
            info.UsageStatisticsDeactivated = OptionSystem.IsOptionActive(LicensingOptions.DeactivateUsageStats)
            Return info
        End Function

        ''' <summary>
        ''' The Windows domain (Item1) and user name (Item2) of the current session.
        ''' </summary>
        Public Shared Function GetDomainAndUser() As Tuple(Of String, String)
            Return Tuple.Create(Environment.UserDomainName, Environment.UserName)
        End Function

        Private Shared Function GetHostVersion() As String
            ' The add-in runs inside the Office application, so the process is the host's.
            Return TryGet(Function() Process.GetCurrentProcess().MainModule.FileVersionInfo.ProductVersion)
        End Function

        Private Shared Function TryGet(read As Func(Of String)) As String
            Try
                Return read()
            Catch ex As Exception
                LorviLin.Common.Logging.Log.Warning($"UserInfo: {ex.Message}")
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
