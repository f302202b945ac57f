Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' The border of a chart area (plot area, series) as the style library stores it: line style,
    ''' weight and colour, given to the area's border as they are.
    ''' </summary>
    <Serializable>
    <SerializedIn("StyleLibraryPersistence", Method.Json, "")>
    Public Class BorderStyleDTO
        Public ReadOnly Property LineStyle As Microsoft.Office.Interop.Excel.XlLineStyle
        Public ReadOnly Property Weight As Microsoft.Office.Interop.Excel.XlBorderWeight
        Public ReadOnly Property Color As Integer

        <JsonConstructor>
        Public Sub New(lineStyle As Microsoft.Office.Interop.Excel.XlLineStyle, weight As Microsoft.Office.Interop.Excel.XlBorderWeight, color As Integer)
            Me.LineStyle = lineStyle
            Me.Weight = weight
            Me.Color = color
        End Sub

        Public Sub ApplyTo(area As Excel.MiseEnPage.Wrappers.IAreaWrapper)
            area.Border.LineStyle = LineStyle
            ' A border without a line keeps its former weight and colour.
            If LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone Then Return
            area.Border.Weight = Weight
            area.Border.Color = Color
        End Sub
    End Class
End Namespace
