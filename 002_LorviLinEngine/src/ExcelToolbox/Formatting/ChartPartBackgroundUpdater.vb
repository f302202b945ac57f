' Background updater for generic chart parts. It formats the ChartFormat that ChartFormatter
' resolves from the selection, and it removes the background by hiding that format's fill.
Imports Microsoft.Office.Interop
Imports ChartFormatter = LorviLin.Engine.ExcelToolbox.Charts.ChartFormatter

Namespace ExcelToolbox.Formatting
    Friend Class ChartPartBackgroundUpdater
        Inherits BackgroundUpdaterBase(Of Microsoft.Office.Interop.Excel.ChartFormat)

        Public Sub New(selection As Object)
            MyBase.New(selection)
        End Sub

        Protected Overrides Function GetPartToFormat(selection As Object) As MsExcel.ChartFormat
            Return ChartFormatter.GetChartPartFormat(selection)
        End Function

        Protected Overrides Sub RemoveBackground(element As MsExcel.ChartFormat)
            element.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        End Sub
    End Class
End Namespace
