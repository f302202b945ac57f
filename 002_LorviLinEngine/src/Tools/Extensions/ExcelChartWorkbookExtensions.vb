Imports System.Runtime.CompilerServices

Namespace Tools
    ''' <summary>
    ''' Extensions for Excel <see cref="MsExcel.Chart"/>: the workbook it belongs to. In the Tools
    ''' namespace, beside ToolsExcel, because its callers import Tools.
    ''' </summary>
    Public Module ExcelChartWorkbookExtensions

        <Extension>
        Public Function GetWorkbook(chart As MsExcel.Chart) As MsExcel.Workbook
            Return ToolsExcel.GetWorkbook(chart)
        End Function

    End Module
End Namespace
