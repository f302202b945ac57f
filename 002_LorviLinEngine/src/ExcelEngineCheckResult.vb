''' <summary>
''' Pass/fail flag of an Excel check plus any range or chart captured.
''' </summary>
Public Structure ExcelEngineCheckResult
    Public CheckResult As Boolean
    Public RangeSelected As Microsoft.Office.Interop.Excel.Range
    Public ChartSelected As Microsoft.Office.Interop.Excel.Chart
    Public Sub New(ByVal res As Boolean)
        CheckResult = res
    End Sub
End Structure
