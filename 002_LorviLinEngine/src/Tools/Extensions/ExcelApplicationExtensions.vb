' Extension methods that read state from a running Excel Application: its window handle,
' workbooks, active sheet or chart, selected charts and calculation mode. FocusExcelWindow depends
' on GetActiveWindowHandler for its handle, and GetSelectedCharts depends on the private
' TryGetShapeRange. The Try-wrapped readers turn a failed COM read into Nothing or an empty array,
' so callers check the result instead of catching.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.OfficeWrapper.Sheet
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Tools.Extensions
    Module ExcelApplicationExtensions

        ''' <summary>
        ''' Gets the handle of the excel window linked to the application.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Function GetActiveWindowHandler(application As Application) As IntPtr
            ' AndAlso short-circuits, so the Office version is only queried when a window is
            ' active; otherwise, or on versions below 15, the application-level Hwnd is used.
            If application.ActiveWindow IsNot Nothing AndAlso OfficeVersionHelper.GetMajorVersionNumber() >= 15 Then
                Return New IntPtr(application.ActiveWindow.BackwardCompatibleHwnd())
            Else
                Return New IntPtr(application.Hwnd)
            End If
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Sub FocusExcelWindow(application As Application)
            ' The handle goes first to ExpandIfMinimized and then to TrySetForeGroundWindow, in
            ' that order.
            Dim hWnd = GetActiveWindowHandler(application)

            NativeAPI.ExpandIfMinimized(hWnd)
            NativeAPI.TrySetForeGroundWindow(hWnd)
        End Sub

        <Runtime.CompilerServices.Extension()>
        Friend Function WorkbooksList(app As Application) As List(Of Workbook)
            Dim workbooks As Workbooks = app.Workbooks
            Return workbooks.ToList
        End Function

        ''' <summary>
        ''' Returns the app's active sheet or chart.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Friend Function ActiveSheetOrChart(app As Application) As ISheet
            Dim activeSheet = app.ActiveSheet
            Return SheetWrapper.Wrap(activeSheet)
        End Function

        ''' <summary>
        ''' Try get the active sheet
        ''' </summary>
        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Public Function TryGetActiveSheet(application As Application) As MsExcel.Worksheet
            Try
                ' Any exception, for example when the active sheet cannot be cast to a Worksheet,
                ' ends in the Catch and yields Nothing.
                Return CType(application.ActiveSheet, MsExcel.Worksheet)
            Catch
                Return Nothing
            End Try
        End Function

        <Runtime.CompilerServices.Extension()>
        Friend Function Union(app As Application, ranges As IList(Of Range)) As Range
            ' Aggregate has no seed, so an empty list throws InvalidOperationException and a
            ' single range comes back without calling Excel's Union; for ranges A, B and C the
            ' result is Union(Union(A, B), C).
            Return ranges.Aggregate(Function(current, range) app.Union(current, range))
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Function GetSelectedCharts(application As Application) As IEnumerable(Of MsExcel.Chart)
            Dim shapes = application.TryGetShapeRange().ToList()
            ' ActiveChart is used only when the selection yields no shapes; with no shapes and no
            ' active chart the filter below returns an empty sequence.
            If Not shapes.Any() AndAlso application.ActiveChart IsNot Nothing Then
                Return {application.ActiveChart}
            End If
            ' Only chart-type shapes pass, and each one's Chart is read lazily when the caller
            ' enumerates the result.
            Return shapes.Where(Function(shape) shape.Type = Microsoft.Office.Core.MsoShapeType.msoChart).Select(Function(shape) shape.Chart)
        End Function

        <DebuggerNonUserCode>
        <Runtime.CompilerServices.Extension()>
        Private Function TryGetShapeRange(application As Application) As IEnumerable(Of Shape)
            Try
                ' Reading ShapeRange fails when the selection has no shapes, and the failure
                ' becomes an empty array rather than an exception.
                Return CType(application.Selection.ShapeRange, ShapeRange).Cast(Of Shape)()
            Catch
                Return New Shape() {}
            End Try
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Function IsCalculationAutomatic(application As Application) As Boolean
            ' Manual and semiautomatic calculation both return False.
            Return application.Calculation = XlCalculation.xlCalculationAutomatic
        End Function

    End Module
End Namespace
