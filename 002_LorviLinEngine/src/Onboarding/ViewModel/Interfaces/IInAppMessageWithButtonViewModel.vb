' Extends the in-app message with one button, given as a command and its caption.
Imports System.Windows.Input

Namespace Onboarding.ViewModel.Interfaces
    Public Interface IInAppMessageWithButtonViewModel
        Inherits IInAppMessageViewModel

        ReadOnly Property ButtonCommand As ICommand
        ReadOnly Property ButtonText As String
    End Interface
End Namespace
