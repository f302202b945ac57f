' Saves Excel application settings when the engine starts and restores them when it stops, so
' engine work can run with screen updating, events and automatic calculation switched off.
' StartEngine captures the values into shared fields according to the storage mode, and StopEngine
' replays them, so the two calls are meant to be paired and the fields hold one snapshot at a
' time. Each setter swallows its own failure, so a setting Excel refuses to change does not stop
' the rest of the start or stop sequence.
Imports Microsoft.Office.Interop.Excel

Class ExcelEngineStateManager
    Implements IEngineStateManager

    ''' <summary>
    ''' Shared by every instance; StartEngine is the only writer of these fields and StopEngine the
    ''' only reader.
    ''' </summary>
    Private Shared _storedScreenUpdating As Boolean
    Private Shared _storedCalculateMode As XlCalculation
    Private Shared _storedEnableEvents As Boolean
    ''' <summary>
    ''' Gate checked by StopEngine: set True by DisableAtStart and ResetAtEnd, False by Keep.
    ''' </summary>
    Private Shared _restoreStoredAppStatus As Boolean

    ''' <summary>
    ''' Start Engine with "Disable at start" mode
    ''' </summary>
    ''' <returns>False if already running, True if successfully started</returns>
    Public Function IOfficeStateManager_StartEngine() As Boolean Implements IEngineStateManager.StartEngine
        ' The interface entry point always uses DisableAtStart, so callers through
        ' IEngineStateManager get the full disable-then-restore behaviour.
        Return StartEngine(AppStatusStorageMode.DisableAtStart)
    End Function

    Public Sub IOfficeStateManager_StopEngine() Implements IEngineStateManager.StopEngine
        StopEngine()
    End Sub

    ''' <summary>
    ''' Start Engine
    ''' </summary>
    ''' <param name="storageMode">Indicates how the application status (eg. ScreenUpdating or EnableEvents)
    ''' will be managed while the Engine is running</param>
    ''' <returns>False if already running, True if successfully started</returns>
    Public Shared Function StartEngine(Optional storageMode As AppStatusStorageMode = AppStatusStorageMode.DisableAtStart) As Boolean
        ' None returns success without raising the started event or touching any stored value.
        If storageMode = AppStatusStorageMode.None Then Return True
        If Engine.Instance.IsRunning Then Return False
        Try
            Engine.Instance.RaiseEngineStarted()
            Select Case storageMode
                Case AppStatusStorageMode.DisableAtStart
                    ' Each original value is read before its setter runs, so StopEngine puts back
                    ' the user's setting rather than the engine's.
                    _storedScreenUpdating = Engine.Excel.Application.ScreenUpdating
                    SetScreenUpdating(False)

                    StoreCalculateMode()
                    SetCalculateMode(XlCalculation.xlCalculationManual)

                    _storedEnableEvents = Engine.Excel.Application.EnableEvents
                    SetEnableEvents(False)

                    ' Only the active workbook is affected, and StopEngine does not restore this
                    ' setting.
                    SetObjectsVisibility(XlDisplayDrawingObjects.xlDisplayShapes)

                    _restoreStoredAppStatus = True
                Case AppStatusStorageMode.Keep
                    ' Keep changes nothing now and clears the restore flag, so StopEngine returns
                    ' before touching any setting.
                    _storedScreenUpdating = False
                    _storedEnableEvents = False
                    _storedCalculateMode = Nothing
                    _restoreStoredAppStatus = False
                Case AppStatusStorageMode.ResetAtEnd
                    ' Records the same three values as DisableAtStart but changes nothing now, so
                    ' the engine runs with the user's settings and StopEngine still resets them
                    ' afterwards.
                    _storedScreenUpdating = Engine.Excel.Application.ScreenUpdating
                    StoreCalculateMode()
                    _storedEnableEvents = Engine.Excel.Application.EnableEvents
                    _restoreStoredAppStatus = True
            End Select
        Catch ex As Exception
            ' Any exception is reported to the engine and turned into False instead of
            ' propagating.
            Engine.Instance.HandleException(ex, "ExcelEngineStateManager.StartEngine")
            Return False
        End Try

        Return True
    End Function

    Public Shared Sub StopEngine()
        ' The undo commit and the stopped event happen on every stop, even when there is nothing
        ' to restore.
        ExcelToolbox.Undo.UndoManager.Commit()

        Engine.Instance.RaiseEngineStopped()
        If Not _restoreStoredAppStatus Then Return

        SetScreenUpdating(_storedScreenUpdating)

        SetCalculateMode(_storedCalculateMode)

        SetEnableEvents(_storedEnableEvents)
    End Sub

    <DebuggerStepThrough>
    Private Shared Sub StoreCalculateMode()
        Try
            ' If reading Calculation throws, the enum's default value is stored instead.
            _storedCalculateMode = Engine.Excel.Application.Calculation
        Catch
            _storedCalculateMode = Nothing
        End Try
    End Sub

    <DebuggerStepThrough>
    Private Shared Sub SetEnableEvents(enableEvents As Boolean)
        Try
            ' Errors are ignored so that one refused setting does not prevent the others from
            ' being applied.
            Engine.Excel.Application.EnableEvents = enableEvents
        Catch

        End Try
    End Sub

    <DebuggerStepThrough>
    Private Shared Sub SetScreenUpdating(screenUpdating As Boolean)
        Try
            Engine.Excel.Application.ScreenUpdating = screenUpdating
        Catch

        End Try
    End Sub

    <DebuggerStepThrough>
    Private Shared Sub SetCalculateMode(calculateMode As XlCalculation)
        Try
            Engine.Excel.Application.Calculation = calculateMode
        Catch

        End Try
    End Sub

    Private Shared Sub SetObjectsVisibility(displayDrawingObjects As XlDisplayDrawingObjects)
        Try
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook = Engine.Excel.Application.ActiveWorkbook
            If workbook Is Nothing Then Return
            ' The property is assigned only when it differs, so an already matching workbook is
            ' left untouched.
            If workbook.DisplayDrawingObjects <> displayDrawingObjects Then workbook.DisplayDrawingObjects = displayDrawingObjects
        Catch

        End Try
    End Sub

End Class
