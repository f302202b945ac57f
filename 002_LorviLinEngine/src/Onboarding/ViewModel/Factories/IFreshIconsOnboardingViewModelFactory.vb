' Creates the three fresh-icons onboarding view models, one method per part, all returning the
' same view model interface.
Imports LorviLin.Engine.Onboarding.ViewModel.Common.FreshIcons

Namespace Onboarding.ViewModel.Factories
    Public Interface IFreshIconsOnboardingViewModelFactory
        Function CreatePart1() As IFreshIconsOnboardingViewModel
        Function CreatePart2() As IFreshIconsOnboardingViewModel
        Function CreatePart3() As IFreshIconsOnboardingViewModel
    End Interface
End Namespace
