Imports LorviLin.Engine.ExcelToolbox.IntegratorTools.SmartPainter
Imports Xunit
Imports Fn = Microsoft.Office.Interop.Excel

Namespace Excel
    ''' <summary>
    ''' The smart painter copies one property of the source cell onto the destination range.
    ''' </summary>
    Public Class SmartPainterTests
        Private Shared Function NewSheet() As Fn.Worksheet
            Dim application As New Fn.Application()
            Return CType(application.Workbooks.Add().Worksheets(1), Fn.Worksheet)
        End Function

        <Fact>
        Public Sub TheOuterEdgesComeFromTheSourceAndAnEdgeWithoutLineClearsTheDestinations()
            Dim sheet = NewSheet()
            Dim source = sheet.Range("A1")
            Dim bottom As Fn.Border = source.Borders(Fn.XlBordersIndex.xlEdgeBottom)
            bottom.LineStyle = Fn.XlLineStyle.xlContinuous
            bottom.Color = 255.0
            bottom.Weight = Fn.XlBorderWeight.xlThick

            Dim destination = sheet.Range("C3:D4")
            Dim destinationTop As Fn.Border = destination.Borders(Fn.XlBordersIndex.xlEdgeTop)
            destinationTop.LineStyle = Fn.XlLineStyle.xlDash
            destinationTop.Color = 65280.0

            Dim copier As IPropertyCopier = New BordersCopier()
            copier.CopyPropertyFromSourceToDestination(source, destination)

            Dim copiedBottom As Fn.Border = destination.Borders(Fn.XlBordersIndex.xlEdgeBottom)
            Assert.Equal(CInt(Fn.XlLineStyle.xlContinuous), CInt(copiedBottom.LineStyle))
            Assert.Equal(255.0, CDbl(copiedBottom.Color))
            Assert.Equal(CInt(Fn.XlBorderWeight.xlThick), CInt(copiedBottom.Weight))
            Dim clearedTop As Fn.Border = destination.Borders(Fn.XlBordersIndex.xlEdgeTop)
            Assert.Equal(CInt(Fn.XlLineStyle.xlLineStyleNone), CInt(clearedTop.LineStyle))
            Assert.Equal(PaintedProperty.Borders, copier.GetPaintedProperty())
        End Sub

        <Fact>
        Public Sub EveryColumnOfTheDestinationTakesTheSourceWidth()
            Dim sheet = NewSheet()
            sheet.Range("A1").ColumnWidth = 21.5
            Dim copier As IPropertyCopier = New WidthCopier()
            copier.CopyPropertyFromSourceToDestination(sheet.Range("A1"), sheet.Range("C1:E2"))
            Assert.Equal(21.5, CDbl(sheet.Range("E9").ColumnWidth))
            Assert.Equal(21.5, CDbl(sheet.Range("C1").ColumnWidth))
        End Sub
    End Class
End Namespace
