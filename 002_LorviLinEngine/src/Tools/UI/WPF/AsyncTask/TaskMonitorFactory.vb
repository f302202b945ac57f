Imports System.Threading
Imports System.Threading.Tasks

Namespace Tools.UI.WPF.AsyncTask
    ''' <summary>
    ''' Builds the task monitors of the screens.
    ''' </summary>
    Public Module TaskMonitorFactory
        ''' <summary>
        ''' Monitors the task that taskFactory returns; started at once when startNow.
        ''' </summary>
        Public Function BuildResetable(Of T)(taskFactory As Func(Of Task(Of T)), startNow As Boolean,
                                             Optional onSuccess As Action = Nothing,
                                             Optional onFailure As Action = Nothing,
                                             Optional onCompleted As Action = Nothing) As ResetableTaskMonitor(Of T)
            Dim monitor As New ResetableTaskMonitor(Of T)(taskFactory, onSuccess, onFailure, onCompleted)
            If startNow Then monitor.ResetAndStartTask()
            Return monitor
        End Function

        ''' <summary>
        ''' Monitors work run on a worker thread each time the monitor is started.
        ''' </summary>
        Public Function BuildResetable(Of T)(work As Func(Of T), onSuccess As Action, onFailure As Action, onCompleted As Action,
                                             cancellationToken As CancellationToken) As ResetableTaskMonitor(Of T)
            Return New ResetableTaskMonitor(Of T)(Function() Task.Factory.StartNew(work, cancellationToken, TaskCreationOptions.None, TaskScheduler.Default),
                                                  onSuccess, onFailure, onCompleted)
        End Function

        ''' <summary>
        ''' Monitors an action run on a worker thread each time the monitor is started; the result is
        ''' True once it has run.
        ''' </summary>
        Public Function BuildResetable(work As Action,
                                       Optional onSuccess As Action = Nothing,
                                       Optional onFailure As Action = Nothing,
                                       Optional onCompleted As Action = Nothing,
                                       Optional cancellationToken As CancellationToken = Nothing) As ResetableTaskMonitor(Of Boolean)
            Return BuildResetable(Of Boolean)(Function()
                                                  work()
                                                  Return True
                                              End Function, onSuccess, onFailure, onCompleted, cancellationToken)
        End Function
    End Module
End Namespace
