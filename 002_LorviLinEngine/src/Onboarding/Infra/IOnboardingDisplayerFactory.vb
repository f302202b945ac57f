' Chooses an onboarding displayer for a given onboarding.
Imports LorviLin.Engine.Onboarding.Domain.Onboardings
Imports LorviLin.Engine.Onboarding.UI.Displayers

Namespace Onboarding.Infra
    Public Interface IOnboardingDisplayerFactory
        Function GetFor(onboarding As IOnboarding) As IOnboardingDisplayer
    End Interface
End Namespace
