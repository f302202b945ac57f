Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces

Namespace Onboarding.ViewModel
    ''' <summary>
    ''' A step of the general PowerPoint tour: a multi-step message with a button that moves the tour on.
    ''' </summary>
    Public Interface IPowerPointGeneralOnboardingViewModel
        Inherits IInAppMessageWithActionButtonViewModel
    End Interface
End Namespace
