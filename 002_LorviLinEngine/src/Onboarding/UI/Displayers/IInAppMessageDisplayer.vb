' Displays an in-app message view model, with a check for whether display is possible.
Imports LorviLin.Engine.Onboarding.ViewModel.Interfaces

Namespace Onboarding.UI.Displayers
    Public Interface IInAppMessageDisplayer
        Sub Display(viewModel As IInAppMessageViewModel)
        Function CanDisplay() As Boolean
    End Interface
End Namespace
