' Holds shared helpers for the running Excel instance and for checking the shape of ranges. The
' continuity check comes in two forms. ThrowIfRangesAreNonContinuous raises
' NonContinuousRangeException. CheckRangeContinuous shows the shared error box and returns False.
' IsExportableSelection also warns and returns False for selection kinds it rejects.
' GetApplication reaches Excel through GetObject, while SetFocusToExcelSpreadsheet uses the
' engine's Application window handle.
Imports LorviLin.Common.Language
Imports LorviLin.Common.UserDialog
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Helpers
    Public Class ExcelHelper
        Public Shared Function GetApplication() As Microsoft.Office.Interop.Excel.Application
            ' GetObject with no path attaches to an Excel instance that is already running and
            ' fails when none is running.
            Return CType(GetObject(, "Excel.Application"), Microsoft.Office.Interop.Excel.Application)
        End Function
        Public Shared Sub ShowNonContinuousRangeError()
            ShowMsgBox(Messages.Instance.Excel.RangeMustBeContinuous, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
        End Sub
        Public Shared Sub ThrowIfRangesAreNonContinuous(ParamArray ranges As Microsoft.Office.Interop.Excel.Range())
            If Not AreRangesContinuous(ranges) Then
                Throw New NonContinuousRangeException
            End If
        End Sub
        Public Shared Sub SetFocusToExcelSpreadsheet()
            Dim desktopWindow As IntPtr = Tools.WindowsAPI.NativeAPI.GetDesktopWindow()
            ' Foreground is moved to the desktop window first, then to Excel's main window, whose
            ' Hwnd is wrapped in an IntPtr.
            Tools.WindowsAPI.NativeAPI.TrySetForeGroundWindow(desktopWindow)
            Dim hwndPtr As New IntPtr(Engine.Excel.Application.Hwnd)
            Tools.WindowsAPI.NativeAPI.TrySetForeGroundWindow(hwndPtr)
        End Sub

        Private Shared Function AreRangesContinuous(ParamArray ranges As Microsoft.Office.Interop.Excel.Range()) As Boolean
            ' All returns True for an empty array, so a call with no ranges passes the check.
            Return ranges.All(Function(range) range.IsContinuous)
        End Function
        Public Shared Function AreBothRangesProportional(destinationRange As Microsoft.Office.Interop.Excel.Range, sourceRange As Microsoft.Office.Interop.Excel.Range) As Boolean
            ' True when each dimension of the destination is a whole multiple of the source. For
            ' example, 6x4 against 2x2 passes, but 5x4 against 2x2 fails because 5 Mod 2 is 1.
            Return (destinationRange.Rows.Count Mod sourceRange.Rows.Count = 0) AndAlso (destinationRange.Columns.Count Mod sourceRange.Columns.Count = 0)
        End Function

        Friend Shared Function IsExportableSelection(selType As Tools.ToolsExcel.ApplicationState.ExcelSelectionType) As Boolean
            ' Nothing, shape ranges and the Others type are rejected, and every other selection
            ' type counts as exportable.
            If selType = Tools.ToolsExcel.ApplicationState.ExcelSelectionType.SelTypeNothing OrElse
                selType = Tools.ToolsExcel.ApplicationState.ExcelSelectionType.SelTypeShapeRange OrElse
                selType = Tools.ToolsExcel.ApplicationState.ExcelSelectionType.SelTypeOthers Then
                ShowMessageBox(
                    Messages.Instance.ExcelWordPptLink.SelectChartOrRange,
                    Messages.Instance.Common.TitleActionImpossible, System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return False
            Else
                Return True
            End If
        End Function

        Friend Shared Function CheckRangeContinuous(range As Microsoft.Office.Interop.Excel.Range) As Boolean
            If Not range.IsContinuous Then
                ShowNonContinuousRangeError()
                Return False
            Else
                Return True
            End If
        End Function
    End Class
End Namespace
