' Runs a list of FixCommands as one command, calling each one's Fix in list order with False so no
' per-fix preview is shown while each fix's OnFix callbacks still run.
Imports System.Windows.Input

Namespace PowerpointToolbox.SlideCheck.UI.Commands
    Public Class MultipleFixCommand
        Implements ICommand

        Private ReadOnly _fixers As List(Of FixCommand)


        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub New(ByVal fixers As List(Of FixCommand))
            _fixers = fixers
        End Sub

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            Engine.PowerPoint.InvokeWithEngine(AddressOf TryFix, Nothing, Nothing, "Multiple Fix Command Execute", Nothing)
        End Sub

        Private Sub TryFix()
            For Each fix As FixCommand In _fixers
                ' An exception other than the invalid-COM one stops the loop, leaving later fixes
                ' unapplied.
                fix.Fix(False)
            Next
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function
    End Class
End Namespace
