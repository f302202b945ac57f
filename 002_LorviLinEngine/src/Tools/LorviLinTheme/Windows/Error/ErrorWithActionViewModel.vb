' View model for an error window with a single action button. The window title, the message shown
' as the inner title and the button label all come from the caller. Details is always empty.
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common

Namespace Tools.LorviLinTheme.Windows.Error
    Friend Class ErrorWithActionViewModel
        Implements IErrorViewModel, IWithAction

        Public ReadOnly Property WindowTitle As String Implements IErrorViewModel.WindowTitle
        Public ReadOnly Property Details As String Implements IErrorViewModel.Details
        Public ReadOnly Property InnerTitle As String Implements IErrorViewModel.InnerTitle
        Public ReadOnly Property DoActionCommand As ICommand Implements IWithAction.DoActionCommand
        Public ReadOnly Property ActionLabel As String Implements IWithAction.ActionLabel

        Private ReadOnly _actionCallback As Action

        Public Sub New(windowTitle$, innerTitle As String, actionCallback As Action, label$)
            _WindowTitle = windowTitle
            _InnerTitle = innerTitle
            ' Only InnerTitle carries the message text for this view model.
            _Details = ""
            _actionCallback = actionCallback
            ' The command parameter must be the Window. The window is closed before the callback
            ' runs, and a non-Window parameter makes DirectCast throw.
            _DoActionCommand = New Commands.ActionCommand(
                Sub(window)
                    DirectCast(window, Window).Close()
                    _actionCallback.Invoke()
                End Sub, False,
                "Error window action button click")
            _ActionLabel = label
        End Sub
    End Class
End Namespace
