' Checks and records, by feature name, whether an onboarding must be shown.
Namespace Onboarding.Infra
    Public Interface IShownOnboardingService
        Function HasToBeShown(featureName As String) As Boolean
        Sub MarkAsShown(featureName As String)
    End Interface
End Namespace
