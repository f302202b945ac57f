Namespace Excel.MiseEnPage.RangeFormatItems
    ''' <summary>What part of a chart a selected object is, for the formats that treat series and points apart.</summary>
    Friend NotInheritable Class SelectionHelper
        Private Sub New()
        End Sub

        Public Shared Function GetSelectionType(selection As Object) As ChartPartType
            If TypeOf selection Is Microsoft.Office.Interop.Excel.Series Then Return ChartPartType.Series
            If TypeOf selection Is Microsoft.Office.Interop.Excel.Point Then Return ChartPartType.Point
            Return ChartPartType.OtherChartPart
        End Function
    End Class
End Namespace
