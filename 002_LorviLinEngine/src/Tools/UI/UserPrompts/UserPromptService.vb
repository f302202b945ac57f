' Shows warnings to the user as modal, topmost message boxes and turns the clicked button into a
' result. Warn copies every field of the warning parameters into the injected MessageBoxBuilder,
' builds the box, shows it and returns its UserChoice. AskUserToAgreeToSave wraps Warn for a plain
' yes-or-no question.
Imports System.Windows
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace Tools.UI.UserPrompts

    ''' <inheritdoc />
    Public class UserPromptService
        Implements IUserPromptService

        Private ReadOnly Property MessageBoxBuilder As MessageBoxBuilder

        Public Sub New(messageBoxBuilder As MessageBoxBuilder)
            Me.MessageBoxBuilder = messageBoxBuilder
        End Sub

        ''' <inheritdoc />
        Public Function Warn(userWarningParameters As IUserWarningParameters) As Message.UserChoices Implements IUserPromptService.Warn

            ' The reset clears labels left over from an earlier warning, because the same builder
            ' instance is kept for the service's whole lifetime.
            MessageBoxBuilder.ResetUserMessage(userWarningParameters.Text,
                                                userWarningParameters.Title)
            MessageBoxBuilder.SetLabelConfirmation(userWarningParameters.ConfirmButtonText)
            MessageBoxBuilder.SetLabelCancel(userWarningParameters.CancelButtonText)
            MessageBoxBuilder.SetCancelAsDefaultButton(userWarningParameters.IsCancelDefaultButton)
            MessageBoxBuilder.SetLabelAlternative(userWarningParameters.AlternativeButtonText)
            Dim messageBox = MessageBoxBuilder.GetResult()

            DisplayInForeground(messageBox)
            Return messageBox.UserChoice

        End Function

        ''' <inheritdoc />
        Public Function AskUserToAgreeToSave(title As String, body As String, confirm As String) As Boolean _
            Implements IUserPromptService.AskUserToAgreeToSave

            ' Only Confirmation yields True; Cancel, the alternative choice or any other result
            ' yields False.
            Return Warn(New UserWarningParameters(title, body).WithCustomConfirmButtonText(confirm)) = Message.UserChoices.Confirmation

        End Function

        ''' <summary>
        ''' Topmost keeps the prompt above other windows while it blocks as a dialog.
        ''' </summary>
        Private Shared Sub DisplayInForeground(promptWindow As Window)
            promptWindow.Topmost = True
            promptWindow.SaferShowDialogWithOwner()
        End Sub

    End Class

End Namespace
