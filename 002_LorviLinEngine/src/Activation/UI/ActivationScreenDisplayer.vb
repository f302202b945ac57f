' Opens the license renewal activation screen as a dialog. It uses the renew-license title, the
' given subtitle and email, and the current system state.
Imports LorviLin.Common.Language
Imports System.Windows
Imports LorviLin.Engine.Activation.UI.ViewModels
Imports LorviLin.Engine.Activation.UI.Views
Imports LorviLin.Engine.Config

Namespace Activation.UI
    Public Class ActivationScreenDisplayer
        Public Shared Sub Display(subtitle As String, email As String)
            ' The fourth argument is passed as False. Its meaning is set inside
            ' ActivationScreenViewModel.
            Dim viewModel = New ActivationScreenViewModel(Messages.Instance.Onboarding.RenewLicense, subtitle, email, False, LocalSettings.SystemState.Instance)
            Dim activationScreen = New ActivationScreen(viewModel)
            ' Nothing is passed as the owner, so the dialog is not tied to any particular parent
            ' window here.
            activationScreen.SaferShowDialogWithOwner(Nothing)
        End Sub
    End Class
End Namespace
