' Extends the in-app message with a step count and the current step index.
Namespace Onboarding.ViewModel.Interfaces
    Public Interface IMultiStepInAppMessageViewModel
        Inherits IInAppMessageViewModel

        ReadOnly Property StepCount As Integer
        ReadOnly Property StepIndex As Integer
    End Interface
End Namespace
