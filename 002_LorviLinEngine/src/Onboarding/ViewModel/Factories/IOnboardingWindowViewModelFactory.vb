' Builds the in-app message view model that displays a given onboarding.
Imports LorviLin.Engine.Onboarding.Domain.Onboardings
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces

Namespace Onboarding.ViewModel.Factories
    Public Interface IOnboardingWindowViewModelFactory
        Function Create(onboarding As IOnboarding) As IInAppMessageViewModel
    End Interface
End Namespace
