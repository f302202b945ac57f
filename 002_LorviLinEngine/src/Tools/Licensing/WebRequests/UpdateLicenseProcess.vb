' Drives the license refresh against the server. It asks the endpoint for the user's license, then
' activates, starts deactivation or only logs, depending on the returned status. The automatic
' path also sends a one-time "last chance" request for users who are not activated with a valid
' license. Afterwards it shows renewal reminders and deactivation warnings, but only when the
' license is valid. The manual path never starts deactivation on revocation and hands the server
' result back to the caller.
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Activation.UI

Namespace Tools.Licensing.WebRequests
Public Class UpdateLicenseProcess
    Public ReadOnly Endpoint As IUpdateLicenseEndpoint
    Public ReadOnly UserDeactivationState As IUserDeactivationState
    Public ReadOnly RenewalReminderHelper As IRenewalReminderHelper
    Public ReadOnly LicensingSystem As ILicensingSystem
    Private ReadOnly _firstTimeAutomaticActivation As IFirstTimeAutomaticActivation

    ''' <summary>
    ''' Every dependency is required; a Nothing argument throws before any field is assigned.
    ''' </summary>
    Public Sub New(endpoint As IUpdateLicenseEndpoint, userDeactivationState As IUserDeactivationState, renewalReminderHelper As IRenewalReminderHelper, licensingSystem As ILicensingSystem, firstTimeAutomaticActivation As IFirstTimeAutomaticActivation)
        If endpoint Is Nothing Then Throw New ArgumentNullException(NameOf(endpoint))
        If userDeactivationState Is Nothing Then Throw New ArgumentNullException(NameOf(userDeactivationState))
        If renewalReminderHelper Is Nothing Then Throw New ArgumentNullException(NameOf(renewalReminderHelper))
        If licensingSystem Is Nothing Then Throw New ArgumentNullException(NameOf(licensingSystem))
        If firstTimeAutomaticActivation Is Nothing Then Throw New ArgumentNullException(NameOf(firstTimeAutomaticActivation))
        Me.Endpoint = endpoint
        Me.UserDeactivationState = userDeactivationState
        Me.RenewalReminderHelper = renewalReminderHelper
        Me.LicensingSystem = licensingSystem
        _firstTimeAutomaticActivation = firstTimeAutomaticActivation
    End Sub

    ''' <summary>
    ''' The thrown ErrorMessageException is not caught here, so it propagates out of
    ''' UpdateLicenseAsync to both public callers.
    ''' </summary>
    Private Shared Sub AssertLicenseIsValid(isValid As Boolean)
        If Not isValid Then Throw New ErrorMessageException(Messages.Instance.Licensing.InvalidLicense)
    End Sub
    
    Public Async Function UpdateLicenseAutomaticallyAsync(userInfo As UserInfo) As Task
        ' The activation can happen since the beginning (while the user is entering its mail address) since we know the right mail.
        If Not _firstTimeAutomaticActivation.ShouldRunFirstTimeAutomaticActivation() AndAlso Not LicensingSystem.IsActivatedWithValidLicense(False) Then
            ' The last-chance request is sent at most once. The first pass records a timestamp,
            ' and later calls return here until ResetDeactivation clears it after a Modified or
            ' Unchanged reply.
            If UserDeactivationState.LastChanceUpdateLicenseAlreadySent.HasValue Then
                Log.Info("We are not running a first time automatic activation, LorviLin is not activated with a valid license and last chance query has already been sent => not sending automatic activation request.")
                Return
            End If
            Log.Info("Invalid license, we will send a last chance query to the server")
            ' Recorded before the request is made, so a server failure still uses up the last
            ' chance.
            UserDeactivationState.SetLastChance(DateTime.Now)
        End If

        ' An empty mail skips the request but still falls through to the reminder and warning
        ' checks below.
        If String.IsNullOrEmpty(userInfo.Mail) Then
            Log.Info("No mail available => not sending automatic activation request.")
        Else
            Await UpdateLicenseAsync(userInfo, True)
        End If

        ' Checked again after the request, because activation or revocation above may have changed
        ' the license state.
        If Not LicensingSystem.IsActivatedWithValidLicense(False) Then Return

        Await RenewalReminderHelper.ShowRenewalReminderIfNeededAsync()

        UserDeactivationState.DisplayDeactivationWarningIfNeeded()
    End Function

    Public Async Function UpdateLicenseManuallyAsync(userInfo As UserInfo) As Task(Of LicensingRequestResult)
        Return Await UpdateLicenseAsync(userInfo, False)
    End Function
   
    ''' <summary>
    ''' deactivateIfRevoked is True only on the automatic path. A Revoked reply then starts the
    ''' grace period only if the app is currently activated with a valid license.
    ''' </summary>
    Private Async Function UpdateLicenseAsync(userInfo As UserInfo, deactivateIfRevoked As Boolean) As Task(Of LicensingRequestResult)
        Dim result = Await TryGetLicenseFromServer(userInfo)
        Select Case result.UpdateLicenseStatus
            Case UpdateLicenseStatus.Revoked
                Log.Info("No license was found in server.")
                If deactivateIfRevoked AndAlso LicensingSystem.IsActivatedWithValidLicense(False) Then
                    Log.Info("Launch deactivation process if needed.")
                    UserDeactivationState.StartDeactivationProcess()
                End If
            Case UpdateLicenseStatus.Modified, UpdateLicenseStatus.Unchanged
                Log.Info($"Found license in sever with status: {result.UpdateLicenseStatus}")
                UserDeactivationState.ResetDeactivation()
                ' The deactivation state is reset before activating. A failed activation, which
                ' throws on the next line, therefore still leaves the countdown cleared.
                Dim isActivationSuccess = LicensingSystem.ActivateLorviLin(result.LicenseCode, False)
                AssertLicenseIsValid(isActivationSuccess)
            ' This status also comes from TryGetLicenseFromServer when the endpoint call throws,
            ' with an empty message and license code.
            Case UpdateLicenseStatus.ServerFailure
                Log.Warning($"Failed to contact Update License endpoint: {result.Message}")
            Case Else
                Log.Info($"Received response with unsupported status: {result.UpdateLicenseStatus}, ignoring it.")
        End Select

        Return result
    End Function
    
    ''' <summary>
    ''' Any exception from the endpoint call is logged and turned into a ServerFailure result with
    ''' empty strings, so callers only need to inspect the status.
    ''' </summary>
    Public Async Function TryGetLicenseFromServer(userInfo As UserInfo) As Task(Of LicensingRequestResult)
        Try
            Return Await Endpoint.CreateRequestAndGetResponseAsync(userInfo)
        Catch ex As Exception
            Log.Warning("Failed to contact Update License endpoint", ex)
            Return New LicensingRequestResult(String.Empty, String.Empty, UpdateLicenseStatus.ServerFailure)
        End Try
    End Function
    
End Class
End Namespace
