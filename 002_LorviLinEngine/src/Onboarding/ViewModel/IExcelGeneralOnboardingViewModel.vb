Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces

Namespace Onboarding.ViewModel
    ''' <summary>
    ''' A step of the general Excel tour: a multi-step message with a button that moves the tour on.
    ''' </summary>
    Public Interface IExcelGeneralOnboardingViewModel
        Inherits IInAppMessageWithActionButtonViewModel
    End Interface
End Namespace
