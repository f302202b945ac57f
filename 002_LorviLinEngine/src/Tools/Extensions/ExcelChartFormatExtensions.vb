' Reads a chart format's Fill, catching any exception from the property and returning Nothing
' instead, so callers must check for Nothing.
Namespace Tools.Extensions
Friend Module ExcelChartFormatExtensions

    <Runtime.CompilerServices.Extension()>
    <DebuggerNonUserCode()>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Friend Function TryGetFill(chartFormat As Microsoft.Office.Interop.Excel.ChartFormat) As Microsoft.Office.Interop.Excel.FillFormat
        Try
            Return chartFormat.Fill
        Catch
            Return Nothing
        End Try
    End Function
End Module
End Namespace
