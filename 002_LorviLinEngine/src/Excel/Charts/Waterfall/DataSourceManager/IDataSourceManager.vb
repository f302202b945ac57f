' Declares a Friend-scoped data source for waterfall charts. Initialization takes a maximum row
' count and reports success as a Boolean, each added Header column comes back as an Excel Range,
' and the chart number is returned as a String.
Imports LorviLin.Engine.ExcelToolbox.Charts.Waterfall

Namespace Excel.Charts.Waterfall.DataSourceManager
Friend Interface IDataSourceManager

    Function InitializeDataSource(maxNumberOfDataRows As Integer) As Boolean
    Sub SetDestinationChartShape(chartShape As Microsoft.Office.Interop.Excel.Shape)

    Function AddColumnRange(numberPoints As Integer, header As Header) As Microsoft.Office.Interop.Excel.Range
    Function GetComputedRange() As Microsoft.Office.Interop.Excel.Range
    Function GetCurrentChartNumber() As String

End Interface
End Namespace
