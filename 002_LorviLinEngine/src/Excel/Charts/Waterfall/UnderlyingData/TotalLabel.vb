' Bundles the Excel ranges for waterfall total labels: label positions and label contents, each
' split into above and below.
Namespace Excel.Charts.Waterfall.UnderlyingData
    Public Class TotalLabel
        Public Property PositionsAbove As Microsoft.Office.Interop.Excel.Range
        Public Property PositionsBelow As Microsoft.Office.Interop.Excel.Range
        Public Property LabelsAbove As Microsoft.Office.Interop.Excel.Range
        Public ReadOnly Property LabelsBelow As Microsoft.Office.Interop.Excel.Range

        Public Sub New(positionsAbove As Microsoft.Office.Interop.Excel.Range, positionsBelow As Microsoft.Office.Interop.Excel.Range, labelsAbove As Microsoft.Office.Interop.Excel.Range, labelsBelow As Microsoft.Office.Interop.Excel.Range)
            Me.PositionsAbove = positionsAbove
            Me.PositionsBelow = positionsBelow
            Me.LabelsAbove = labelsAbove
            ' LabelsBelow is read-only, so it is set through its backing field here and stays
            ' fixed; the other three may be reassigned later.
            Me._LabelsBelow = labelsBelow
        End Sub

    End Class
End Namespace
