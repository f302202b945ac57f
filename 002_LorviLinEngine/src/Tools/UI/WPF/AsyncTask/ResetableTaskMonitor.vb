Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Tools.UI.WPF.AsyncTask
    ''' <summary>
    ''' A task monitor that can start its task again: each ResetAndStartTask (or its Command) makes a
    ''' new task from the factory and watches it.
    ''' </summary>
    Public Class ResetableTaskMonitor(Of T)
        Inherits TaskMonitorBase(Of T)

        Private ReadOnly _taskFactory As Func(Of Task(Of T))

        Public Sub New(taskFactory As Func(Of Task(Of T)), onSuccess As Action, onFailure As Action, onCompleted As Action)
            MyBase.New(onSuccess, onFailure, onCompleted)
            _taskFactory = taskFactory
            Command = New ActionCommand(Sub(parameter) ResetAndStartTask(), Function(parameter) Not IsRunning, True)
        End Sub

        ''' <summary>
        ''' Starts the task again; disabled while it runs.
        ''' </summary>
        Public ReadOnly Property Command As ICommand

        Public Sub ResetAndStartTask()
            MonitorAsync(_taskFactory()).FireAndForget
        End Sub
    End Class
End Namespace
