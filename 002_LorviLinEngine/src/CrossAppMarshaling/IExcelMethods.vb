' Declares the operations an Excel-side implementation exposes, grouped by its double-quote
' comments: finding sources in a workbook, copying an export to the clipboard and recording or
' unrecording it, undo and chart updates, chart creation, smart formatting, and sending the
' selection to other Office applications. Export sources are passed untyped as Object.
Namespace CrossAppMarshaling
Public Interface IExcelMethods
    Inherits IExposedMethods

    '' MakeFakeSource
    Function ExposedGetSourceTableInWb(wb As Microsoft.Office.Interop.Excel.Workbook, uid As String, uid2 As String) As Microsoft.Office.Interop.Excel.Name()
    ''' <summary>
    ''' Array form of ExposedGetSourceTableInWb: both identifier arguments become String arrays, and
    ''' the result is still an array of Name.
    ''' </summary>
    Function ExposedGetSourceTablesInWb(wb As Microsoft.Office.Interop.Excel.Workbook, uid As String(), uid2 As String()) As Microsoft.Office.Interop.Excel.Name()
    ''' <summary>
    ''' Chart form of the table lookup: it takes the same workbook and two identifiers but returns
    ''' Chart objects instead of Name objects.
    ''' </summary>
    Function ExposedGetSourceChartInWb(wb As Microsoft.Office.Interop.Excel.Workbook, uid As String, uid2 As String) As Microsoft.Office.Interop.Excel.Chart()
    Function ExposedGetSourceChartsInWb(wb As Microsoft.Office.Interop.Excel.Workbook, uid As String(), uid2 As String()) As Microsoft.Office.Interop.Excel.Chart()

    '' Excel Export
    Function ExposedGetExportResizeRatio(xlsApp As Microsoft.Office.Interop.Excel.Application) As Double
    Sub ExposedCopySourceToClipBoardAndRecordExport(source As Object, singleCellExportedAsText As Boolean, pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance)
    Sub ExposedCopyValuesToRangeContentSource(source As Object)
    ''' <summary>
    ''' Counterpart of the record step in ExposedCopySourceToClipBoardAndRecordExport, and it takes
    ''' the same untyped source.
    ''' </summary>
    Sub ExposedUnrecordExport(source As Object)
    ''' <summary>
    ''' Only a setter is declared, so callers cannot read this flag back through this interface.
    ''' </summary>
    Sub SetExportUpdateOngoing(value As Boolean)

    '' UpdateAll
    Sub Undo(workbook As Microsoft.Office.Interop.Excel.Workbook)
    Sub UpdateLorvilinCharts()

    '' Charts
    Sub CreateChart(type As ExcelToolbox.Charts.Charting.ChartType)

    '' Smart format
    Sub SmartFormatSelection()

    '' ExportToPowerPoint
    Sub ExportSelectionToPowerPoint()

    '' ExportToWord
    Sub ExportSelectionToWord()

End Interface

End Namespace
