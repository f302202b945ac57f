Imports LorviLin.Common.Helpers

Namespace ExcelToolbox.Charts
    Partial Friend MustInherit Class CagrChartWrapper

        ''' <summary>
        ''' Draws the CAGR along the line: its label at the line's middle, an arrow from the line's
        ''' start to the label and one from the label to the line's end, grouped as one shape.
        ''' </summary>
        Private Function AddCagr(arrowLine As Geometry.Line) As Microsoft.Office.Interop.Excel.Shape
            Dim textBox As Microsoft.Office.Interop.Excel.Shape = AddCagrTextBox(arrowLine.GetMiddlePointTop())
            Dim firstPart = CreateArrowFirstPart(textBox, arrowLine.StartPoint.Left, arrowLine.StartPoint.Top)
            Dim secondPart = CreateArrowSecondPart(textBox, arrowLine.EndPoint.Left, arrowLine.EndPoint.Top)
            Dim cagr As Microsoft.Office.Interop.Excel.Shape = Chart.Shapes.Range(New String() {firstPart.Name, textBox.Name, secondPart.Name}).Group()
            cagr.Name = ArrowMarkerName
            Return cagr
        End Function
    End Class
End Namespace
