Imports System.Threading.Tasks
Imports LorviLin.Common.Wpf

Namespace Tools.UI.WPF.AsyncTask
    ''' <summary>
    ''' Watches a task for the screens that bind to its state: running, completed, its result or
    ''' its error message, and calls the given actions when it succeeds, fails and completes.
    ''' </summary>
    Public MustInherit Class TaskMonitorBase(Of T)
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _onSuccess As Action
        Private ReadOnly _onFailure As Action
        Private ReadOnly _onCompleted As Action

        Protected Sub New(onSuccess As Action, onFailure As Action, onCompleted As Action)
            _onSuccess = onSuccess
            _onFailure = onFailure
            _onCompleted = onCompleted
        End Sub

        Public ReadOnly Property Task As Task(Of T)

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return Task IsNot Nothing AndAlso Not Task.IsCompleted
            End Get
        End Property

        Public ReadOnly Property IsCompleted As Boolean
            Get
                Return Task IsNot Nothing AndAlso Task.IsCompleted
            End Get
        End Property

        Public ReadOnly Property IsSuccessfullyCompleted As Boolean
            Get
                Return Task IsNot Nothing AndAlso Task.Status = TaskStatus.RanToCompletion
            End Get
        End Property

        Public ReadOnly Property IsFaulted As Boolean
            Get
                Return Task IsNot Nothing AndAlso (Task.IsFaulted OrElse Task.IsCanceled)
            End Get
        End Property

        Public ReadOnly Property Result As T
            Get
                Return If(IsSuccessfullyCompleted, Task.Result, Nothing)
            End Get
        End Property

        Public ReadOnly Property ErrorMessage As String
            Get
                Return Task?.Exception?.GetBaseException()?.Message
            End Get
        End Property

        ''' <summary>
        ''' Watches the task and tells the bindings about it now and once it has ended.
        ''' </summary>
        Protected Async Function MonitorAsync(taskToMonitor As Task(Of T)) As Task
            _Task = taskToMonitor
            NotifyAllPropertiesChanged()
            Try
                Await taskToMonitor
            Catch
                ' The error stays on the task: ErrorMessage reads it.
            End Try
            NotifyAllPropertiesChanged()
            If IsSuccessfullyCompleted Then
                _onSuccess?.Invoke()
            Else
                _onFailure?.Invoke()
            End If
            _onCompleted?.Invoke()
        End Function
    End Class
End Namespace
