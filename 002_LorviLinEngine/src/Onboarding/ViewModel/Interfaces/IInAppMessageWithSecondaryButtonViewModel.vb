' Adds a second button, as a command and caption, on top of the message that already has a primary
' button.
Imports System.Windows.Input

Namespace Onboarding.ViewModel.Interfaces
    Public Interface IInAppMessageWithSecondaryButtonViewModel
        Inherits IInAppMessageWithButtonViewModel

        ReadOnly Property SecondaryButtonCommand As ICommand
        ReadOnly Property SecondaryButtonText As String
    End Interface
End Namespace
