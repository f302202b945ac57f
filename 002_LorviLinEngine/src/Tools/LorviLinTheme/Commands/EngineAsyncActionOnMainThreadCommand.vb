' Wraps an asynchronous delegate as a WPF command. When executed, it moves the work onto the
' engine's main-thread dispatcher and runs the delegate through
' Engine.Instance.InvokeWithEngineAsync, passing the feature name and an optional check list.
' Execute starts this chain through FireAndForget and returns at once, so the caller neither waits
' for completion nor sees the outcome. CanExecute always returns True, and CanExecuteChanged is
' never raised here.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Input
Imports System
Imports LorviLin.Common.Extensions

Namespace Tools.LorviLinTheme.Commands
    ' Executes an Engine Asynchronous action on Engine main thread
    Friend Class EngineAsyncActionOnMainThreadCommand
        Implements ICommand

        Private ReadOnly _asyncAction As Func(Of Task)
        Private ReadOnly _featureName As String
        Private ReadOnly _checkList As IEngineCheckList


        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged


        ''' <summary>
        ''' Convenience overload that uses Nothing for the check list.
        ''' </summary>
        Public Sub New(asyncAction As Func(Of Task), featureName As String)
            Me.New(asyncAction, featureName, Nothing)
        End Sub
        Public Sub New(asyncAction As Func(Of Task), featureName As String, checkList As IEngineCheckList)
            _asyncAction = asyncAction
            _featureName = featureName
            _checkList = checkList
        End Sub


        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            ' The command parameter is ignored, and FireAndForget is given Nothing as its
            ' argument.
            ExecuteAsync().FireAndForget(Nothing)
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Private Async Function ExecuteAsync() As Task
            Await Engine.Instance.
                MainThreadDispatcher.
                InvokeAsync(AddressOf ExecuteWithEngineAsync)
        End Function

        Private Async Function ExecuteWithEngineAsync() As Task
            Await Engine.Instance.InvokeWithEngineAsync(_asyncAction, _checkList, Nothing, _featureName)
        End Function
    End Class
End Namespace
