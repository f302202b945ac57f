' Wraps an ICommand so that an action runs before each Execute. CanExecute and its change
' notifications come unchanged from the wrapped command.
Imports System.Windows.Input

Namespace Tools.LorviLinTheme.Commands
Public Class WithActionBeforeExecuteCommand
  Implements ICommand

  Private WithEvents _command As ICommand
  Private ReadOnly _action As Action

  Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

  Public Sub New(command As ICommand, action As Action)
    _command = command
    _action = action
  End Sub

  Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
    Return _command.CanExecute(parameter)
  End Function

  Public Sub Execute(parameter As Object) Implements ICommand.Execute
    ' The action runs regardless of what CanExecute returns. If the action throws, the wrapped
    ' command is not executed.
    _action.Invoke()
    _command.Execute(parameter)
  End Sub

  Private Sub ForwardCanExecuteChanged(sender As Object, e As EventArgs) Handles _command.CanExecuteChanged
    RaiseEvent CanExecuteChanged(sender, e)
  End Sub
End Class
End Namespace
