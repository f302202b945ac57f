' Puts a list of Excel instances into a quiet state for the length of a Using block, then restores
' them. Execute turns off screen updating, interactivity and events and sets calculation to
' manual. Dispose sets back each value that was captured. Original values sit in nullable arrays
' indexed like the instance list, and only instances flagged as disabled are restored. Each
' calculation-mode change is wrapped in a snapshot and restore of every workbook's Saved flag.
' Before deactivating, a blocked-COM state is detected, and if it persists the user is asked to
' close the preview pane.
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Excel
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace ImportExcel.Helpers
    Friend Class ExcelDeactivator
        Implements IDisposable
        ''' <summary>
        ''' Shared by every deactivator. It is set when a blocked Excel was pushed to the
        ''' foreground, and the next Dispose of any instance gives the foreground back to this
        ''' process's main window and clears it.
        ''' </summary>
        Private Shared _resetProcessMainWindowToForeground As Boolean

        ''' <summary>
        ''' The caller's list itself, not a copy. Dispose releases every element with
        ''' ReleaseComObject and clears it, so the caller's list ends empty.
        ''' </summary>
        Private ReadOnly _excelInstances As List(Of MsExcel.Application)

        ''' <summary>
        ''' Sized to the instance count at construction, so an empty list gives zero-length arrays,
        ''' since maxIndex is -1. Nothing means the value was never read, and restore skips it.
        ''' </summary>
        Private ReadOnly _screenUpdatings As Boolean?()
        Private ReadOnly _interactives As Boolean?()
        Private ReadOnly _enableEvents As Boolean?()
        Private ReadOnly _calculationModes As MsExcel.XlCalculation?()
        ''' <summary>
        ''' Set at the start of DeactivateExcel, before any property is touched, so an instance that
        ''' fails halfway is still restored for what was captured.
        ''' </summary>
        Private ReadOnly _xlInstancesDisabled As Boolean?()

        Public Sub New(excelInstances As List(Of MsExcel.Application))
            _excelInstances = excelInstances

            Dim maxIndex As Integer = excelInstances.Count - 1
            ReDim _screenUpdatings(maxIndex)
            ReDim _interactives(maxIndex)
            ReDim _enableEvents(maxIndex)
            ReDim _calculationModes(maxIndex)
            ReDim _xlInstancesDisabled(maxIndex)
        End Sub

        Public Sub Execute()
            DeactivateExcelApps()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ReactivateExcelApps()
        End Sub

        Private Sub ReactivateExcelApps()
            Dim maxIndex As Integer = _excelInstances.Count - 1
            ' All instances are released, but only flagged ones are restored. If Execute threw at
            ' instance k, later instances are released without being touched.
            For i As Integer = 0 To maxIndex
                Dim xlsApp As MsExcel.Application = _excelInstances(i)
                If _xlInstancesDisabled(i) Then
                    ReactivateExcel(xlsApp, _screenUpdatings(i), _interactives(i), _enableEvents(i), _calculationModes(i))
                End If
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlsApp)
            Next

            If _resetProcessMainWindowToForeground Then
                _resetProcessMainWindowToForeground = False
                NativeAPI.TrySetForeGroundWindow(Process.GetCurrentProcess.MainWindowHandle)
            End If

            _excelInstances.Clear()
        End Sub

        ''' <summary>
        ''' Each property is written back only if it was captured. Calculation goes through
        ''' ResetCalculationMode so the Saved flags survive the recalculation.
        ''' </summary>
        Private Shared Sub ReactivateExcel(excelApp As MsExcel.Application, screenUpdating As Boolean?, interactive As Boolean?, enableEvents As Boolean?, calculationMode As MsExcel.XlCalculation?)
            If screenUpdating.HasValue Then
                excelApp.ScreenUpdating = screenUpdating.Value
            End If

            If interactive.HasValue Then
                excelApp.Interactive = interactive.Value
            End If

            If enableEvents.HasValue Then
                excelApp.EnableEvents = enableEvents.Value
            End If

            If calculationMode.HasValue Then
                ResetCalculationMode(excelApp, calculationMode.Value)
            End If
        End Sub

        Private Sub DeactivateExcel(excelApp As MsExcel.Application, i As Integer)
            _xlInstancesDisabled(i) = True
            Dim xlApp As MsExcel.Application = excelApp
            ' the OfficeActions do not need to reset those properties as the document is available
            ' but we will reset the app state before a simulation to fall in the same conditions as in a live execution
            Dim previousScreenUpdating = xlApp.ScreenUpdating
            ' Each original value is stored only after the write of False succeeded. If a write
            ' throws, that slot stays Nothing and Dispose leaves that property alone.
            excelApp.ScreenUpdating = False
            _screenUpdatings(i) = previousScreenUpdating
            Dim previousInteractive = xlApp.Interactive
            excelApp.Interactive = False
            _interactives(i) = previousInteractive
            Dim previousEnableEvents = xlApp.EnableEvents
            excelApp.EnableEvents = False
            _enableEvents(i) = previousEnableEvents
            ' Stored here and stored again in SetCalculationModeToManual. If the switch to manual
            ' throws, this earlier value still drives the restore.
            _calculationModes(i) = xlApp.Calculation
            xlApp = Nothing

            ' Manual Calc Mode => Need to be applied for all Sheets
            SetCalculationModeToManual(excelApp, i)
        End Sub

        ''' <summary>
        ''' For each instance: if it is blocked, focus its window and set the shared flag, then
        ''' deactivate it, then check again and throw if it is still blocked. A MessageException
        ''' passes through. Any other failure, such as a COM error from a closed instance, is logged
        ''' and replaced with the unavailable-app message.
        ''' </summary>
        Private Sub DeactivateExcelApps()
            Try
                Log.Info("Deactivate Excel Application state")

                Dim maxIndex As Integer = _excelInstances.Count - 1
                For i As Integer = 0 To maxIndex
                    Dim xlsApp As MsExcel.Application = _excelInstances.Item(i)
                    If ExcelIsBuggyBecauseOfPreviewPane(_excelInstances(i)) Then
                        'if set as foreground, the focus will be back to a hidden Excel when the add-in opens a dialog and messes up everything
                        'But by doing that, the preview pane toggle will be disabled while the dialog is displayed, which is cool. 
                        Log.Info("File Explorer preview pane detected, applying a hack")
                        _resetProcessMainWindowToForeground = True
                        NativeAPI.TrySetForeGroundWindow(New IntPtr(_excelInstances(i).Hwnd))
                    End If
                    DeactivateExcel(_excelInstances(i), i)
                    If ExcelIsBuggyBecauseOfPreviewPane(_excelInstances(i)) Then
                        Throw New ErrorMessageException(Messages.Instance.Excel.PleaseClosePreviewPane)
                    End If

                    xlsApp = Nothing
                Next
            Catch ex As MessageException
                Throw
            Catch ex As Exception
                Log.Info("Failed because Excel application is unavailable", ex)
                Throw New ErrorMessageException(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.ExcelAppUnavailable)
            End Try
        End Sub

        ''' <summary>
        ''' Switching the mode back recalculates cells. The Finally restores each workbook's Saved
        ''' flag even if the assignment throws.
        ''' </summary>
        Private Shared Sub ResetCalculationMode(excelApp As MsExcel.Application, calculationMode As MsExcel.XlCalculation)
            Dim workbooks As List(Of MsExcel.Workbook) = excelApp.WorkbooksList()
            Dim workbooksSavedState As List(Of Boolean) = GetWorkbooksSavedState(workbooks)

            Try
                ' set the calculation mode to original mode to re-calculate cells
                excelApp.Calculation = calculationMode
            Finally
                ResetWorkbooksSavedState(workbooksSavedState, workbooks)
            End Try
        End Sub

        ''' <summary>
        ''' The previous mode is recorded only after manual mode was applied, and Saved flags are
        ''' restored as in ResetCalculationMode.
        ''' </summary>
        Private Sub SetCalculationModeToManual(excelApp As MsExcel.Application, index As Integer)
            Dim workbooks As List(Of MsExcel.Workbook) = excelApp.WorkbooksList()
            Dim workbooksSavedState As List(Of Boolean) = GetWorkbooksSavedState(workbooks)

            Try
                Dim previousCalculationMode = excelApp.Calculation
                excelApp.Calculation = MsExcel.XlCalculation.xlCalculationManual
                _calculationModes(index) = previousCalculationMode
            Finally
                ResetWorkbooksSavedState(workbooksSavedState, workbooks)
            End Try
        End Sub

        Private Shared Function GetWorkbooksSavedState(workbooks As List(Of MsExcel.Workbook)) As List(Of Boolean)
            Dim workbooksSavedState As New List(Of Boolean)()
            Dim maxIndex As Integer = workbooks.Count - 1
            For i As Integer = 0 To maxIndex
                Dim workbook As MsExcel.Workbook = workbooks(i)
                workbooksSavedState.Add(workbook.Saved)
            Next
            Return workbooksSavedState
        End Function

        ''' <summary>
        ''' Entries are matched by position. Both callers pass the same workbook list they
        ''' snapshotted, so the counts agree.
        ''' </summary>
        Private Shared Sub ResetWorkbooksSavedState(workbookSavedState As List(Of Boolean), workbooks As List(Of MsExcel.Workbook))
            If workbookSavedState.Count <> workbooks.Count Then
                Throw New ArgumentException("ResetWorkbooksSavedState: lists have different lengths")
            End If

            Dim maxIndex As Integer = workbooks.Count - 1
            For i As Integer = 0 To maxIndex
                Dim workbook As MsExcel.Workbook = workbooks(i)
                workbook.Saved = workbookSavedState.Item(i)
            Next
        End Sub

        'File Explorer has a ghost toggle preview pane button that blocks Excel's COM interface if Excel is launched through a Shortcut or through a
        'process start.
        'The best way to detect it is to try every excel function that should not fail unless Excel is locked
        Private Shared Function ExcelIsBuggyBecauseOfPreviewPane(app As MsExcel.Application) As Boolean
            Dim activeWindow As MsExcel.Window = app.ActiveWindow
            If activeWindow IsNot Nothing Then Return False

            Dim activeWorkbook As MsExcel.Workbook = app.ActiveWorkbook
            If activeWorkbook IsNot Nothing Then Return False

            Dim workbooks As MsExcel.Workbooks = app.Workbooks
            If workbooks.Count = 0 Then Return False

            Dim windows As MsExcel.Windows = app.Windows
            If windows.Count = 0 Then Return False

            Return True
        End Function
    End Class
End Namespace
