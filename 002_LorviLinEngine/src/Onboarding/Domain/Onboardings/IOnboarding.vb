' An onboarding that reports whether it must be shown and can be marked as shown.
Namespace Onboarding.Domain.Onboardings
    Public Interface IOnboarding
        Function HasToBeShown() As Boolean
        Sub MarkAsShown()
    End Interface
End Namespace
