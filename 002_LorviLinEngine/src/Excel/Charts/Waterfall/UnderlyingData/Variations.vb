' Holds a waterfall chart's variation data: four Excel ranges split by sign and by above or below,
' plus one label series for positive and one for negative variations; every property stays
' writable after construction.
Namespace Excel.Charts.Waterfall.UnderlyingData
    Public Class Variations
        Public Property NegativeAbove As Microsoft.Office.Interop.Excel.Range
        Public Property PositiveAbove As Microsoft.Office.Interop.Excel.Range
        Public Property NegativeBelow As Microsoft.Office.Interop.Excel.Range
        Public Property PositiveBelow As Microsoft.Office.Interop.Excel.Range

        Public Property PositiveLabels As LabelSeries
        Public Property NegativeLabels As LabelSeries

        ''' <summary>
        ''' All four ranges share one type, so arguments passed out of this negative-then-positive
        ''' order still compile.
        ''' </summary>
        Public Sub New(negativeAbove As Microsoft.Office.Interop.Excel.Range, positiveAbove As Microsoft.Office.Interop.Excel.Range, negativeBelow As Microsoft.Office.Interop.Excel.Range, positiveBelow As Microsoft.Office.Interop.Excel.Range, positiveLabels As LabelSeries, negativeLabels As LabelSeries)
            Me.NegativeAbove = negativeAbove
            Me.PositiveAbove = positiveAbove
            Me.NegativeBelow = negativeBelow
            Me.PositiveBelow = positiveBelow
            Me.PositiveLabels = positiveLabels
            Me.NegativeLabels = negativeLabels
        End Sub
    End Class
End Namespace
