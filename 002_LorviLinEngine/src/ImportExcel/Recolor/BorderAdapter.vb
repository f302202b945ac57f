Imports Microsoft.Office.Interop

Namespace ImportExcel.Recolor
  ''' <summary>
  ''' One edge border of a cell as the recolouring reads it: colour, line style and weight.
  ''' </summary>
  Public Class BorderAdapter
    ''' <summary>The four edges of a cell, the borders a recolouring goes through.</summary>
    Public Shared ReadOnly BorderIndices As MsExcel.XlBordersIndex() = {
      MsExcel.XlBordersIndex.xlEdgeLeft, MsExcel.XlBordersIndex.xlEdgeTop,
      MsExcel.XlBordersIndex.xlEdgeRight, MsExcel.XlBordersIndex.xlEdgeBottom}

    Public ReadOnly Property Index As MsExcel.XlBordersIndex
    Public ReadOnly Property Color As RGBColor
    Public ReadOnly Property Style As Integer
    Public ReadOnly Property Weight As Integer

    Public Sub New(index As MsExcel.XlBordersIndex, color As RGBColor, style As Integer, weight As Integer)
      Me.Index = index
      Me.Color = color
      Me.Style = style
      Me.Weight = weight
    End Sub
  End Class
End Namespace
