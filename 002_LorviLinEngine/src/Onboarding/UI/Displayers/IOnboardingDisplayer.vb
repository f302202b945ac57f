' One call that displays a given onboarding.
Imports LorviLin.Engine.Onboarding.Domain.Onboardings

Namespace Onboarding.UI.Displayers
    Public Interface IOnboardingDisplayer
        Sub Display(onboarding As IOnboarding)
    End Interface
End Namespace
