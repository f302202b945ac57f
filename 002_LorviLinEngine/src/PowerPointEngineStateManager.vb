' Tracks whether the PowerPoint engine is running by raising start and stop events on the shared
' Engine instance. It also lets callers wait asynchronously until a running engine stops. A start
' is refused while the engine already runs, and can optionally open a new PowerPoint undo entry.
Imports LorviLin.Common.Logging

Friend Class PowerPointEngineStateManager
    Implements IEngineStateManager

    ''' <summary>
    ''' The interface path always opens a new undo entry.
    ''' </summary>
    Public Function IOfficeStateManager_StartEngine() As Boolean Implements IEngineStateManager.StartEngine
        Return StartEngine(True)
    End Function

    Public Sub IOfficeStateManager_StopEngine() Implements IEngineStateManager.StopEngine
        StopEngine()
    End Sub

    Public Shared Function StartEngine(Optional startNewUndoEntry As Boolean = True) As Boolean
        ' Returning False lets callers tell that another operation already holds the engine.
        If Engine.Instance.IsRunning Then
            Return False
        End If

        Engine.Instance.RaiseEngineStarted()

        If startNewUndoEntry Then
            StartUndoEntry()
        End If

        Return True
    End Function

    Public Shared Sub StartUndoEntry()
        Engine.PowerPoint.Application.StartNewUndoEntry()
    End Sub

    Public Shared Sub StopEngine()
        Engine.Instance.RaiseEngineStopped()
    End Sub

    ''' <summary>
    ''' Polls every 25 ms. `/` is floating division, so 1000 ms gives Timeout 40.0. The loop returns
    ''' False once Increment reaches 41, after about 41 delays. If the engine is not running, it
    ''' returns True at once.
    ''' </summary>
    Friend Shared Async Function WaitForEngine(milliseconds As Integer, Optional cancellationToken As Threading.CancellationToken? = Nothing) As Task(Of Boolean)
        Dim Increment = 0
        Dim Timeout = milliseconds / 25
        While Engine.Instance.IsRunning
            If Increment > Timeout Then
                Log.Error($"Waited for PowerPoint Engine for {milliseconds} milliseconds, still not available")
                Return False
            End If
            ' A Nothing token is never treated as cancelled. Cancellation is only noticed between
            ' delays, so the wait can continue for up to 25 ms after cancellation is requested.
            If cancellationToken IsNot Nothing AndAlso cancellationToken.GetValueOrDefault.IsCancellationRequested Then
                Log.Info($"WaitForEngine canceled by user")
                Return False
            End If
            Await Task.Delay(25)
            Increment += 1
        End While
        Return True
    End Function
End Class
