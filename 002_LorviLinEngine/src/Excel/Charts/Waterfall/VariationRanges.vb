' Gathers six Excel column ranges for a waterfall chart's variations: positive and negative values
' below and above, plus positive and negative label position columns. Every property is read-only,
' so the set is fixed once built.
Namespace Excel.Charts.Waterfall
    Public Class VariationRanges

        ''' <summary>
        ''' Arguments are positional and all of one Range type; here positive comes before negative,
        ''' unlike the Variations constructor, so a swap compiles silently.
        ''' </summary>
        Public Sub New(positiveBelowColumn As Microsoft.Office.Interop.Excel.Range, negativeBelowColumn As Microsoft.Office.Interop.Excel.Range, positiveAboveColumn As Microsoft.Office.Interop.Excel.Range, negativeAboveColumn As Microsoft.Office.Interop.Excel.Range, positiveLabelPositionsColumn As Microsoft.Office.Interop.Excel.Range, negativeLabelPositionsColumn As Microsoft.Office.Interop.Excel.Range)
            _PositiveBelowColumn = positiveBelowColumn
            _NegativeBelowColumn = negativeBelowColumn
            _PositiveAboveColumn = positiveAboveColumn
            _NegativeAboveColumn = negativeAboveColumn
            _PositiveLabelPositionsColumn = positiveLabelPositionsColumn
            _NegativeLabelPositionsColumn = negativeLabelPositionsColumn
        End Sub

        Public ReadOnly Property PositiveBelowColumn As Microsoft.Office.Interop.Excel.Range

        Public ReadOnly Property NegativeBelowColumn As Microsoft.Office.Interop.Excel.Range

        Public ReadOnly Property PositiveAboveColumn As Microsoft.Office.Interop.Excel.Range

        Public ReadOnly Property NegativeAboveColumn As Microsoft.Office.Interop.Excel.Range

        Public ReadOnly Property PositiveLabelPositionsColumn As Microsoft.Office.Interop.Excel.Range

        Public ReadOnly Property NegativeLabelPositionsColumn As Microsoft.Office.Interop.Excel.Range
    End Class
End Namespace
