' Holds the persisted countdown that disables the app once the server reports the license revoked.
' StartDeactivationProcess stamps the failure date once. DisplayDeactivationWarningIfNeeded then
' warns at most once a day and, three days after that date, removes the license and shows the
' license form. ResetDeactivation clears all three dates. Each change writes the whole object back
' through SystemState.Instance.UserCheckState.
Imports LorviLin.Common
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.Activation.UI
Imports LorviLin.Engine.Config.LocalSettings

Namespace Tools.Licensing.WebRequests
<Serializable>
<SerializedIn("Exchanges with LorviLin endpoints")>
Public Class UserDeactivationState
    Implements IUserDeactivationState
    ''' <summary>
    ''' Grace period, in days, between the first failed check and deactivation.
    ''' </summary>
    Private Const DeactivationDelay As Integer = 3
    Public Property DateCheckUserFailed As Date
    Public Property LastAlertDisplayed As Date
    ''' <summary>
    ''' Nothing means no last-chance request has been recorded since the last reset.
    ''' </summary>
    Private _lastChanceUpdateLicenseAlreadySent As Date? = Nothing

    Public ReadOnly Property LastChanceUpdateLicenseAlreadySent As Date? Implements IUserDeactivationState.LastChanceUpdateLicenseAlreadySent
        Get
            Return _lastChanceUpdateLicenseAlreadySent
        End Get
    End Property

    Public ReadOnly Property DeactivationPending As Boolean
        Get
            ' Date's default value (Nothing) marks that no failure has been recorded.
            Return DateCheckUserFailed <> Nothing
        End Get
    End Property

    Public Sub SetLastChance(value As Date) Implements IUserDeactivationState.SetLastChance
        _lastChanceUpdateLicenseAlreadySent = value
        SaveState()
    End Sub

    Public Sub StartDeactivationProcess() Implements IUserDeactivationState.StartDeactivationProcess
        If DateCheckUserFailed <> Nothing Then Return ' User was already blocked
        ' Repeated revocations keep the first date, so the three-day deadline is never pushed
        ' back.
        DateCheckUserFailed = DateTime.Now
        LastAlertDisplayed = Nothing
        SaveState()
    End Sub

    Private ReadOnly Property DaysLeftBeforeDeactivation As Integer
        Get
            ' Rounded up. If the failure was recorded 1.2 days ago, 1.8 days remain and 2 is
            ' returned; past the deadline the result is zero or negative.
            Return CInt(Math.Ceiling(DateCheckUserFailed.AddDays(DeactivationDelay).Subtract(DateTime.Now).TotalDays))
        End Get
    End Property

    Private Sub SaveState()
        SystemState.Instance.UserCheckState = Me
    End Sub

    Public Sub ResetDeactivation() Implements IUserDeactivationState.ResetDeactivation
        DateCheckUserFailed = Nothing
        LastAlertDisplayed = Nothing
        _lastChanceUpdateLicenseAlreadySent = Nothing
        SaveState()
    End Sub

    Public Sub DisplayDeactivationWarningIfNeeded() Implements IUserDeactivationState.DisplayDeactivationWarningIfNeeded
        ' Without an activated license there is nothing to deactivate, so the countdown has no
        ' effect.
        If Not LicensingSystem.HasLicenseAndIsActivated(False) Then Return
        If Not DeactivationPending Then Return

        ' For example, with a failure at noon on Monday, from noon on Thursday the license is
        ' removed instead of a warning being shown.
        If Date.Now >= DateCheckUserFailed.AddDays(DeactivationDelay) Then
            RemoveLicenseAndDeactivateLorviLin()
            DisplayLicenseForm(Messages.Instance.Onboarding.YourLicenseHasExpired)
        ElseIf LastAlertDisplayed = Nothing OrElse Date.Now > LastAlertDisplayed.AddDays(1) Then ' alert every day
            ' Stamped and saved before the alert is queued, so the next check within a day will
            ' not repeat it.
            LastAlertDisplayed = Date.Now
            SaveState()
            DisplayAlert()
        End If

    End Sub

    Private Sub RemoveLicenseAndDeactivateLorviLin()
        Log.Info($"{NameOf(DisplayDeactivationWarningIfNeeded)}: user check has been failing for too long (since {DateCheckUserFailed}), deactivating LorviLin")
        Try
            ' Deactivation goes through the module's licensing system, while the event below is
            ' raised through the shared LicensingSystem.
            LicensingModule.GetLicensingSystem().DeactivateLorviLin()
        Catch ex As Exception
            Log.Fatal($"{NameOf(DisplayDeactivationWarningIfNeeded)}: the license might still be present", ex)
        End Try

        ' Raised even when DeactivateLorviLin threw.
        LicensingSystem.RaiseEvent_InvalidLicenseDetected()
    End Sub

    Private Sub DisplayAlert()
        Dim warning As String
        Dim remainingDays = DaysLeftBeforeDeactivation
        ' Falls back to the "expires today" text whenever the rounded count is not positive.
        If remainingDays > 0 Then
            Dim plural = Messages.Instance.DateTime.ToNumberOfDays(remainingDays)
            warning = String.Format(Messages.Instance.Onboarding.YourLicenseExpiresInXx, plural)
        Else
            warning = Messages.Instance.Onboarding.YourLicenseExpiresToday
        End If

        DisplayLicenseForm(warning)
    End Sub

    Private Shared Sub DisplayLicenseForm(warning As String)
        ' Queues the form on the main thread without awaiting it, so the caller continues at once.
        Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub() ActivationScreenDisplayer.Display(warning, LicensingSystem.GetUserMail().Address)).FireAndForget(Nothing)
    End Sub
End Class
End Namespace
