Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Integrator
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' Colour replacement (J41) with the add-in started, as the colour form's OK runs it on the
    ''' active presentation (the form itself is Windows Forms).
    ''' </summary>
    <Collection("Add-in")>
    Public Class ColorReplacementTests
        <Fact>
        Public Sub TheColourIsReplacedInFillsOutlinesTextAndTablesOfSlidesAndLayouts()
            Dim application As New Application()
            Dim presentation = application.Presentations.Add()
            Dim slide = presentation.Slides.AddSlide(1, presentation.SlideMaster.CustomLayouts(2))
            Dim red = ColorTranslator.ToOle(Color.Red)
            Dim box = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 10, 10, 200, 40)
            box.Fill.ForeColor.RGB = red
            box.Line.ForeColor.RGB = ColorTranslator.ToOle(Color.Green)
            box.TextFrame.TextRange.Text = "Red text"
            box.TextFrame.TextRange.Font.Color.RGB = red
            Dim table = slide.Shapes.AddTable(1, 1)
            table.Table.Cell(1, 1).Shape.Fill.ForeColor.RGB = red
            Dim layoutShape = presentation.SlideMaster.CustomLayouts(2).Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, 0, 0, 10, 10)
            layoutShape.Line.ForeColor.RGB = red
            LoadAddIn(application)

            Call New PowerPointColorReplacer().Replace(Color.Red, Color.Blue, Nothing)

            Dim blue = ColorTranslator.ToOle(Color.Blue)
            Assert.Equal(blue, box.Fill.ForeColor.RGB)
            Assert.Equal(ColorTranslator.ToOle(Color.Green), box.Line.ForeColor.RGB)
            Assert.Equal(blue, box.TextFrame.TextRange.Font.Color.RGB)
            Assert.Equal(blue, table.Table.Cell(1, 1).Shape.Fill.ForeColor.RGB)
            Assert.Equal(blue, layoutShape.Line.ForeColor.RGB)
        End Sub
    End Class
End Namespace
