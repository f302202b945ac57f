' Combines two ICommand instances into one. Execute runs the first and then the second with the
' same parameter. CanExecute is true only when both agree, and CanExecuteChanged subscriptions are
' forwarded to both inner commands.
Imports System.Windows.Input


Namespace Tools.LorviLinTheme.Commands
Public Class CompositeCommand
    Implements ICommand
    ReadOnly _command1 As ICommand
    ReadOnly _command2 As ICommand

    Public Sub New(command1 As ICommand, command2 As ICommand)
        _command1 = command1
        _command2 = command2
    End Sub

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' If the first command throws, the second never runs.
        _command1.Execute(parameter)
        _command2.Execute(parameter)
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' AndAlso short-circuits, so the second command is not queried once the first returns
        ' False.
        Return _command1.CanExecute(parameter) AndAlso _command2.CanExecute(parameter)
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler _command1.CanExecuteChanged, value
            AddHandler _command2.CanExecuteChanged, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler _command1.CanExecuteChanged, value
            RemoveHandler _command2.CanExecuteChanged, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            CanExecute(sender)
        End RaiseEvent
    End Event
End Class
End Namespace
