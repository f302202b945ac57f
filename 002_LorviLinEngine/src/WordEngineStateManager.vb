' Brackets an engine action in Word. StartEngine refuses to run while the engine is already
' running; otherwise it may open a custom undo record and turn off screen updating, then raises
' the started event. StopEngine may close the undo record, restores screen updating, then raises
' the stopped event. The shared flag carries the screen-updating decision from one call to the
' other.
Imports LorviLin.Engine.Tools

Imports Msword = Microsoft.Office.Interop.Word

Friend Class WordEngineStateManager
    Implements IEngineStateManager

    ''' <summary>
    ''' True only when StartEngine itself switched screen updating off, so StopEngine never turns it
    ''' on if it was already off beforehand.
    ''' </summary>
    Private Shared _disableScreenUpdatingAndResetAtStopEngine As Boolean

    Public Function StartEngine() As Boolean Implements IEngineStateManager.StartEngine
        ' The interface start opens no undo record and leaves screen updating as it is.
        Return StartEngine(False, "", False)
    End Function

    Public Sub StopEngine() Implements IEngineStateManager.StopEngine
        StopEngine(False)
    End Sub

    Public Shared Function StartEngine(
                                startCustomRecord As Boolean,
                                Optional undoRecordName As String = "",
                                Optional disableScreenUpdating As Boolean = False) As Boolean
        If Engine.Instance.IsRunning Then
            Return False
        End If

        If startCustomRecord Then
            ToolsWord.TryToStartCustomRecord(Engine.Word.Application, undoRecordName)
        End If
        _disableScreenUpdatingAndResetAtStopEngine = disableScreenUpdating AndAlso Engine.Word.Application.ScreenUpdating
        If _disableScreenUpdatingAndResetAtStopEngine Then
            Engine.Word.Application.ScreenUpdating = False
        End If
        Engine.Instance.RaiseEngineStarted()
        Return True
    End Function

    Public Shared Sub StopEngine(endCustomRecord As Boolean)

        If endCustomRecord Then
            ToolsWord.TryToEndCustomRecord(Engine.Word.Application, False, "")
        End If

        If _disableScreenUpdatingAndResetAtStopEngine Then
            Engine.Word.Application.ScreenUpdating = True
        End If

        Engine.Instance.RaiseEngineStopped()
    End Sub
End Class
