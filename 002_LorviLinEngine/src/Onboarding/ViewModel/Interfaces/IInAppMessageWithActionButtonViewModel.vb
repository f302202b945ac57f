Namespace Onboarding.ViewModel.Interfaces
    ''' <summary>
    ''' A step of a multi-step tour whose primary button moves the tour on.
    ''' </summary>
    Public Interface IInAppMessageWithActionButtonViewModel
        Inherits IMultiStepInAppMessageViewModel, IInAppMessageWithButtonViewModel
    End Interface
End Namespace
