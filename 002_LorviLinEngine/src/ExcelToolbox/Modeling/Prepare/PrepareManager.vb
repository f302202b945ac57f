' Runs a chosen set of prepare actions over the active workbook and saves the result as a separate
' prepare workbook. The shared Prepare entry point builds one action object per requested type,
' checks preconditions, shows the wait form, and then runs the actions. The order is set by
' PerformActions and PrepareWindows, not by the order the caller gave. The workbook manager, the
' final report and the wait form are created together in the constructor and shared for the whole
' run. On any exception the workbook manager is asked to recover and the user is warned.
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Modeling.Prepare

Friend Class PrepareManager

    Private ReadOnly _prepareWorkbookManager As PrepareWorkbookManager

    ''' <summary>The Excel the add-in runs in.</summary>
    Private Shared ReadOnly Property Application As Microsoft.Office.Interop.Excel.Application
        Get
            Return Engine.Excel.Application
        End Get
    End Property

    Private ReadOnly _prepareWaitForm As PrepareWaitForm

    Private ReadOnly _finalReport As New FinalReport

    ''' <summary>
    ''' One action per requested type, keyed by that type; the rest of the class treats a missing
    ''' key as an action that was not chosen.
    ''' </summary>
    ReadOnly _actions As Dictionary(Of PrepareActionType, IPrepareAction)

    Private Sub New(actionsEnumeration As IEnumerable(Of PrepareActionType), saved As Boolean)
        _prepareWorkbookManager = New PrepareWorkbookManager(Application.ActiveWorkbook, saved)
        ' ToDictionary throws on a repeated key, so each action type may appear only once in the
        ' input.
        _actions = actionsEnumeration.ToDictionary(Function(a) a, Function(a) PrepareActionFactory.Build(a))
        _prepareWaitForm = PrepareWaitForm.CreateInstance(_actions, _finalReport)
    End Sub


    ''' <summary>
    ''' A new manager is built for each call, so no state carries over between runs.
    ''' </summary>
    Friend Shared Function Prepare(actions As IEnumerable(Of PrepareActionType), saved As Boolean) As PrepareResult
        Dim prepareManager As New PrepareManager(actions, saved)
        Dim isSucceeded = prepareManager.Prepare()

        Return New PrepareResult(isSucceeded)
    End Function

    Private Function Prepare() As Boolean
        Try
            ' A failed precondition returns False before the report starts, yet the Finally block
            ' still tries to delete the temporary file.
            If Not CheckPreconditions() Then Return False
            _finalReport.Start(_prepareWorkbookManager.PrepareWorkbookTempFullName)

            PerformPrepare()

            Return True

        Catch ex As Exception

            Log.Fatal("Prepare failed", ex)
            ' Recovery has its own Try so that an error while recovering is only logged and does
            ' not stop the message box and the wait form's Fail call below.
            Try
                _prepareWorkbookManager.PrepareFailed()
            Catch e As Exception
                Log.Fatal("Prepare and recover failed", e)
            End Try
            UserDialog.ShowMsgBox(Messages.Instance.Excel.Modeling.Clean.Failed, MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
            _prepareWaitForm.Fail()
            Return False

        Finally
            ' Reached on success, on a failed precondition and after an error, so every exit path
            ' tries to remove the temporary file.
            DeleteTempFile()
        End Try

    End Function

    Private Sub DeleteTempFile()
        FileDeleter.TrySaferDelete(_prepareWorkbookManager.PrepareWorkbookTempFullName)
    End Sub

    Private Function CheckPreconditions() As Boolean

        If Not _actions.Any() Then
            UserDialog.ShowMsgBox(Messages.Instance.Excel.Modeling.Clean.SelectAtLeastOneAction, MsgBoxStyle.Exclamation Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleError)
            Return False
        End If

        ' True when at least one chosen action reports CheckRange; the flag is passed on to the
        ' workbook manager's own checks.
        Dim actionsLimitedToRanges As Boolean = _actions.Any(Function(kvp) kvp.Value.CheckRange)

        If Not _prepareWorkbookManager.CheckPreconditions(actionsLimitedToRanges) Then Return False

        Return True
    End Function

    Private Sub PerformPrepare()
        ' Done is reached only if every action and the save finish without throwing; otherwise the
        ' Catch in Prepare calls Fail instead.
        _prepareWaitForm.Show(PrepareForm.GetInstance())

        PerformActions()

        _prepareWorkbookManager.SaveAsPrepareWorkbook()
        _prepareWaitForm.Done()

    End Sub

    ''' <summary>
    ''' Each action type runs over the whole workbook before the next one starts, and window-level
    ''' actions come last in PrepareWindows. Sheets are read again from the active workbook for each
    ''' pass, so passes after the deletion of hidden sheets see only the sheets that remain.
    ''' </summary>
    Private Sub PerformActions()
        SetFormNotTopMost()

        For Each sheet As Worksheet In Application.ActiveWorkbook.Worksheets
            DoPrepareIfNeeded(PrepareActionType.RemoveFormulas, sheet)
        Next

        For Each sheet As Worksheet In Application.ActiveWorkbook.Worksheets
            DoPrepareIfNeeded(PrepareActionType.DeleteHiddenRowsColumnsAndSheets, sheet)
        Next

        DoPrepareIfNeeded(PrepareActionType.RemoveAllLinks, Application.ActiveWorkbook)
        DoPrepareIfNeeded(PrepareActionType.DeleteAllNames, Application.ActiveWorkbook)

        For Each sheet As Worksheet In Application.ActiveWorkbook.Worksheets

            ' Checked before walking UsedRange, so a run without this action does not visit every
            ' cell.
            If _actions.ContainsKey(PrepareActionType.ConvertThemeColorsToFixedColors) Then
                For Each cell As Range In sheet.UsedRange
                    DoPrepareIfNeeded(PrepareActionType.ConvertThemeColorsToFixedColors, cell)
                Next
            End If
        Next
        DoPrepareIfNeeded(PrepareActionType.RemoveWatches, Application)

        For Each sheet As Worksheet In Application.ActiveWorkbook.Worksheets
            DoPrepareIfNeeded(PrepareActionType.RemoveComments, sheet)
        Next

        For Each sheet As Worksheet In Application.ActiveWorkbook.Worksheets
            DoPrepareIfNeeded(PrepareActionType.RemoveAutocolor, sheet)
        Next

        PrepareWindows()
    End Sub

    ''' <summary>
    ''' Does something only while the wait form is still top-most, and it clears TopMost at the end,
    ''' so later calls do nothing. On version 15 and above the active Excel window is brought to the
    ''' foreground and any error is ignored. On older versions ScreenUpdating is switched on and
    ''' back off, but only when it was already off.
    ''' </summary>
    Private Sub SetFormNotTopMost()
        If _prepareWaitForm.TopMost Then
            If OfficeVersionHelper.GetMajorVersionNumber() >= 15 Then

                'Needed to prevent PrepareWaitForm to mask Excel window
                Try
                    Dim excelWindow As Window = Application.ActiveWindow
                    If excelWindow IsNot Nothing Then
                        WindowsAPI.NativeAPI.TrySetForeGroundWindow(New IntPtr(excelWindow.BackwardCompatibleHwnd()))
                    End If
                Catch
                End Try
            Else
                If Not Application.ScreenUpdating Then
                    'Prevent SendKeys to mess with other apps
                    Application.ScreenUpdating = True
                    Application.ScreenUpdating = False
                End If
            End If

            _prepareWaitForm.TopMost = False
        End If
    End Sub

    ''' <summary>
    ''' An action type the user did not choose is skipped without error; chosen actions always get
    ''' Nothing as their second argument.
    ''' </summary>
    Private Sub DoPrepareIfNeeded(prepareActionType As PrepareActionType, prepareParameter As Object)
        Dim prepareAction As IPrepareAction = Nothing

        If _actions.TryGetValue(prepareActionType, prepareAction) Then
            prepareAction.Prepare(prepareParameter, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each window is activated in turn, and the sheet active in it is recorded by window handle
    ''' the first time that window is seen. The last block uses this record to restore each window's
    ''' sheet, unless SelectFirstSheet was chosen. At the end the window that was active on entry is
    ''' activated again.
    ''' </summary>
    Private Sub PrepareWindows()

        Dim activeWindow As Window = Application.ActiveWindow
        Dim windowsWorksheetsHandled As New Dictionary(Of Int32, Worksheet)
        Dim workbook As Workbook = Application.ActiveWorkbook
        Dim windows As Windows = workbook.Windows

        If _actions.ContainsKey(PrepareActionType.ZoomReset) Then
            'Important to start with Window, otherwise the current worksheet zoom will change
            For Each window As Window In windows
                window.Activate()
                If Not windowsWorksheetsHandled.ContainsKey(window.BackwardCompatibleHwnd()) Then
                    windowsWorksheetsHandled.Add(window.BackwardCompatibleHwnd(), Application.ActiveSheet)
                End If

                Dim sheets As Sheets = workbook.Worksheets
                For Each sheet As Worksheet In sheets
                    ' ZoomReset receives the window while each sheet is selected in turn; with 2
                    ' windows and 3 sheets it runs 6 times.
                    TryPrepare(window, sheet, PrepareActionType.ZoomReset)
                Next
            Next
        End If

        If _actions.ContainsKey(PrepareActionType.SelectFirstCell) Then

            ' The current ScreenUpdating value is saved and then restored in Finally, even if an
            ' action throws.
            Dim screenUpdating As Boolean
            Try
                screenUpdating = Application.ScreenUpdating
                Application.ScreenUpdating = True
                For Each window As Window In windows
                    window.Activate()
                    If Not windowsWorksheetsHandled.ContainsKey(window.BackwardCompatibleHwnd()) Then
                        windowsWorksheetsHandled.Add(window.BackwardCompatibleHwnd(), Application.ActiveSheet)
                    End If
                    Dim sheets As Sheets = workbook.Worksheets
                    For Each _sheet As Worksheet In sheets
                        TryPrepare(_sheet, _sheet, PrepareActionType.SelectFirstCell)
                    Next
                Next
            Finally
                Application.ScreenUpdating = screenUpdating
            End Try
        End If

        Dim selectFirstSheet As Boolean = _actions.ContainsKey(PrepareActionType.SelectFirstSheet)
        Dim refreshWindowsSelectedSheet As Boolean = windowsWorksheetsHandled.Any
        'This selection must be always performed after others to put users selection at the current place, and not Window 1 selection
        If selectFirstSheet OrElse refreshWindowsSelectedSheet Then
            For Each win As Window In windows
                win.Activate()

                If selectFirstSheet Then
                    Dim sheets As Sheets = workbook.Worksheets
                    _actions(PrepareActionType.SelectFirstSheet).Prepare(sheets, Nothing)
                Else
                    ' Selects again the sheet recorded for this window's handle, undoing the
                    ' selections made while the sheets were walked.
                    DirectCast(windowsWorksheetsHandled.Item(win.BackwardCompatibleHwnd), _Worksheet).Select()
                End If
            Next
        End If

        activeWindow.Activate()
    End Sub

    <DebuggerNonUserCode>
    Private Sub TryPrepare(objectToPrepare As Object, worksheet As Worksheet, prepareActionType As PrepareActionType)
        Try
            DirectCast(worksheet, _Worksheet).Select()
            _actions(prepareActionType).Prepare(objectToPrepare, Nothing)

        Catch ex As Exception
            Log.Debug("Prepare : couldn't select sheet, probably because it was hidden", ex)
        End Try
    End Sub


End Class

End Namespace
