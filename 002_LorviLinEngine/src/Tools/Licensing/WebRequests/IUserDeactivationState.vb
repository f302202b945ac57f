' Tracks a user's deactivation: start or reset it, warn when needed, and record a last-chance
' date. That date is read back as a nullable Date, which is empty when nothing has been sent.
Namespace Tools.Licensing.WebRequests
Public Interface IUserDeactivationState
    Sub StartDeactivationProcess()
    Sub ResetDeactivation()
    Sub DisplayDeactivationWarningIfNeeded()
    Sub SetLastChance(value As Date)
    ReadOnly Property LastChanceUpdateLicenseAlreadySent As Date?
End Interface
End Namespace
