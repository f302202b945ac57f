Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces

Namespace Onboarding.ViewModel
    ''' <summary>
    ''' A step of the Fresh Icons tour: a multi-step message with a button that moves the tour on.
    ''' </summary>
    Public Interface IFreshIconsOnboardingViewModel
        Inherits IInAppMessageWithActionButtonViewModel
    End Interface
End Namespace
