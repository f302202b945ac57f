Imports Microsoft.Office.Interop
Imports LorviLin.Common.Enums

Namespace Tools.Extensions
Public Module ExcelWindowExtensions

    ''' <summary>
    ''' Get the length of selected sheets list
    ''' </summary>
    ''' <param name="win">The Window object</param>
    ''' <returns>The length of selected sheets list</returns>
    <System.Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Public Function GetSelectedSheetsCount(win As Microsoft.Office.Interop.Excel.Window) As Integer
        ' Any failure reading SelectedSheets returns 0, the same value a caller would see with
        ' nothing selected.
        Try
            Dim selected As Microsoft.Office.Interop.Excel.Sheets = win.SelectedSheets
            Return selected.Count
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' In Excel 2010 window.Hwnd will return 0 when the workbook is maximized. However, the spy++ tool
    ''' will return the correct Hwnd
    ''' </summary>
    ''' <param name="window">Excel window</param>
    ''' <returns>Hwnd pointer to the window</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function BackwardCompatibleHwnd(window As Microsoft.Office.Interop.Excel.Window) As Int32
        ' On Office 2010 this returns 0 without reading Hwnd. Callers must treat 0 as no usable
        ' handle.
        If OfficeVersionHelper.GetMajorVersionNumber = OfficeVersions.v2010 Then
            Return 0
        End If

        ' Hwnd is read through late binding on Object, and the result is converted to Int32 on
        ' return.
        Dim windowObj As Object = window
        Dim hwnd As Object = windowObj.Hwnd
        Return hwnd
    End Function
End Module
End Namespace
