' View model for an error window with two buttons. The action command closes the window and runs
' the caller's callback. The contact-support command closes the window and passes Details to
' MailSender.SendLogToSupport. Both commands expect the Window itself as their command parameter.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Engine.Tools.Debugging

Namespace Tools.LorviLinTheme.Windows.Error
    Friend Class ErrorWithActionAndContactSupportViewModel
        Implements IErrorViewModel, IWithAction, IWithContactSupport

        Private ReadOnly _actionCallback As Action

        Public ReadOnly Property WindowTitle As String Implements IErrorViewModel.WindowTitle

        Public ReadOnly Property InnerTitle As String Implements IErrorViewModel.InnerTitle

        Public ReadOnly Property Details As String Implements IErrorViewModel.Details

        Public ReadOnly Property DoActionCommand As ICommand Implements IWithAction.DoActionCommand

        Public ReadOnly Property ActionLabel As String Implements IWithAction.ActionLabel

        Public ReadOnly Property ContactSupportCommand As ICommand Implements IWithContactSupport.ContactSupportCommand

        Public Sub New(windowTitle As String, message As String, actionCallback As Action, actionLabel As String)
            _WindowTitle = windowTitle
            _InnerTitle = message
            _Details = Details
            _actionCallback = actionCallback
            ' InvokeAction and ContactSupport cast the command parameter with DirectCast, so a
            ' parameter that is not a Window throws InvalidCastException before anything else
            ' happens.
            _DoActionCommand = New Commands.ActionCommand(AddressOf InvokeAction, False, "Error window action button click")
            _ContactSupportCommand = New Commands.ActionCommand(AddressOf ContactSupport, True, "Tools error send")
            _ActionLabel = actionLabel
        End Sub

        Private Sub InvokeAction(window As Object)
            ' The window is closed first, so the callback runs after the error dialog is gone.
            DirectCast(window, Window).Close()
            _actionCallback.Invoke()
        End Sub

        Private Sub ContactSupport(window As Object)
            ' The same close-first order holds here: the mail is sent only after the dialog has
            ' closed.
            DirectCast(window, Window).Close()
            MailSender.SendLogToSupport(Details)
        End Sub
    End Class
End Namespace
