' Fills in the user's activation email on first load or after a version change, trying sources in
' a fixed order and stopping at the first usable one. An email that already came from a license is
' kept. Otherwise the phony-email route is used if it is enabled. Failing that, the code tries the
' on-premises directory lookup, run on a background task with a timeout, then the Azure AD email
' that Office 2016 or later keeps in the registry. Directory and Office results must be non-empty,
' valid addresses, and UserInfo is updated in place. All log lines share one prefix.
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Logging

Namespace Tools.Licensing
Friend Class FirstTimeAutomaticActivation
    Implements IFirstTimeAutomaticActivation

    Private Const LogPrefix As String = "[First load activation process]"

    ' Now we allow to enter the computer locked
    ' When the computer is locked/unlocked GetUserPrincipalCurrentMail often returns an empty string
    Private Const GetUserPrincipalCurrentMailDelay As Integer = 10000

    ''' <summary>
    ''' This injected dependency decides whether the phony-email route is taken and supplies its
    ''' address.
    ''' </summary>
    Private ReadOnly _phonyEmailActivation As IPhonyEmailActivation

    Public Sub New(phonyEmailActivation As IPhonyEmailActivation)
        _phonyEmailActivation = phonyEmailActivation
    End Sub

    Public Function ShouldRunFirstTimeAutomaticActivation() As Boolean Implements IFirstTimeAutomaticActivation.ShouldRunFirstTimeAutomaticActivation
        ' Either condition is enough: a first load, or a version change since the last load.
        Return Config.LocalSettings.SystemState.Instance.LorviLinVersionHasChangedSinceLastLoad OrElse Config.LocalSettings.SystemState.Instance.IsLorviLinFirstLoad
    End Function

    Public Sub UpdateMailUsingAdIfFirstTimeActivation(userInfo As UserInfo) Implements IFirstTimeAutomaticActivation.UpdateMailUsingAdIfFirstTimeActivation
        If Not ShouldRunFirstTimeAutomaticActivation() Then
            LogInfo("This is not LorviLin first load, nor has LorviLin version changed since last load => ignore first load activation process")
            Return
        End If

        ' Any origin other than Unknown means an email was already set, so it is left untouched.
        If userInfo.MailOrigin <> EmailOrigin.Unknown Then
            LogInfo($"Email retrieved from an existing license ({userInfo.Mail})")
            Return
        End If

        If _phonyEmailActivation.IsEnabled() Then
            LogInfo("Phony email activation is enabled, using Windows SID")
            ' The returned value is stored as it is, and the origin becomes PhonyEmail whatever
            ' that value is.
            userInfo.Mail = _phonyEmailActivation.TryGetActivationEmail()
            userInfo.MailOrigin = EmailOrigin.PhonyEmail
            Return
        End If

        LogInfo("Trying to retrieve AD email from Windows login info...")
        Dim email As String = GetActiveDirectoryEmail()

        If Not String.IsNullOrEmpty(email) Then
            LogInfo($"Email retrieved from AD ({email})")
            userInfo.Mail = email
            userInfo.MailOrigin = EmailOrigin.FromActiveDirectory
            Return
        End If

        LogInfo("Trying to retrieve AZURE AD email from Office login info...")
        ' if the email retrieved from AD was not ok (maybe the user is connected with his MS365 account instead of his windows account),
        email = GetAzureActiveDirectoryEmail()

        If Not String.IsNullOrEmpty(email) Then
            LogInfo($"Email retrieved from Office ({email})")
            userInfo.Mail = email
            userInfo.MailOrigin = EmailOrigin.FromAzureActiveDirectory
            Return
        End If


        LogInfo("No email retrieved")
        ' When every source fails, both fields are reset so that callers see no email and an
        ' Unknown origin.
        userInfo.Mail = Nothing
        userInfo.MailOrigin = EmailOrigin.Unknown
    End Sub

    Private Shared Function GetActiveDirectoryEmail() As String
        ' trying to Get AD email with a timeout (system freezes in case of VPN connection)
        Dim task = Threading.Tasks.Task.Run(Function() TryGetUserPrincipalCurrentMail())
        ' Wait returns False after 10000 ms; the task keeps running, and its later result is
        ' ignored.
        Dim completed = task.Wait(GetUserPrincipalCurrentMailDelay)
        If Not completed Then
            ' Wait not finished on time, we do NOT cancel the task, because we may have wait there enough (we already waited 10 s)
            LogError($"AD email: {NameOf(TryGetUserPrincipalCurrentMail)} task timeout expired")
            Return ""
        End If

        ' The ?. operator lets a null EmailAddress become Nothing, and trimming removes
        ' surrounding whitespace before validation.
        Dim email As String = task.Result?.Trim()

        ' AD email has been retrieved into the email variable?
        If String.IsNullOrEmpty(email) Then
            LogError("AD email is null or empty")
            Return ""
        End If


        If Not CommonTools.StringIsValidEmailAddress(email) Then
            LogError($"AD email is not valid ({email})")
            Return ""
        End If

        Return email
    End Function

    <DebuggerNonUserCode()>
    Private Shared Function TryGetUserPrincipalCurrentMail() As String
        Try
            ' Every exception is turned into an empty string, so the caller treats it the same as
            ' having no email.
            Return DirectoryServices.AccountManagement.UserPrincipal.Current.EmailAddress
        Catch ex As InvalidCastException
            ' An InvalidCastException is logged at info level rather than as an error.
            LogInfo("AD email: UserPrincipal.Current.EmailAddress threw an InvalidCastException, the user may be using Azure AD")
            Return ""
        Catch ex As Exception
            LogError("AD email: UserPrincipal.Current.EmailAddress threw an exception", ex)
            Return ""
        End Try
    End Function

    Private Shared Function GetAzureActiveDirectoryEmail() As String
        Dim officeVersion As OfficeVersions = OfficeVersionHelper.GetMajorVersionNumber()

        ' Office versions older than 2016 skip the registry lookup entirely.
        If officeVersion < OfficeVersions.v2016 Then
            LogInfo("Office version is anterior to 2016, not trying to retrieve Azure AD email from Office")
            Return ""
        End If

        ' The Office version is passed on so that the registry location can depend on it.
        Dim email As String = RegistryLocations.GetAzureActiveDirectoryEmail(officeVersion)

        If String.IsNullOrEmpty(email) Then
            LogError("Azure AD email from Office is null or empty")
            Return ""
        End If


        If Not CommonTools.StringIsValidEmailAddress(email) Then
            LogError($"Azure AD email from Office is not valid ({email})")
            Return ""
        End If

        Return email
    End Function

    Private Shared Sub LogInfo(message As String)
        Log.Info($"{LogPrefix} {message}")
    End Sub

    Private Shared Sub LogError(message As String, Optional ex As Exception = Nothing)
        Log.Error($"{LogPrefix} {message}", ex)
    End Sub
End Class
End Namespace
