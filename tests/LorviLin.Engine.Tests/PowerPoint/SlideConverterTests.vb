Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' Converting slides to a new layout: a text box lying where an empty placeholder of the new
    ''' layout is moves its text into the placeholder; text elsewhere stays where it is.
    ''' </summary>
    Public Class SlideConverterTests
        <Fact>
        Public Sub ATextBoxOverAnEmptyPlaceholderFillsItAndOtherTextBoxesStay()
            Dim presentation = New Application().Presentations.Add()
            Dim slide = presentation.Slides.AddSlide(1, presentation.SlideMaster.CustomLayouts(1))
            Dim placeholder = slide.Shapes.AddPlaceholder(PpPlaceholderType.ppPlaceholderBody, 100, 100, 400, 200)
            Dim overPlaceholder = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 110, 110, 380, 180)
            overPlaceholder.TextFrame.TextRange.Text = "Moved text"
            Dim elsewhere = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 600, 400, 100, 40)
            elsewhere.TextFrame.TextRange.Text = "Note"

            Call New PlaceholderFiller().ExecuteAsync(slide.Parent.Slides.Range()).Wait()

            Assert.Equal("Moved text", placeholder.TextFrame.TextRange.Text)
            Dim remaining = slide.Shapes.Cast(Of Shape)().Select(Function(shape) shape.TextFrame.TextRange.Text).ToList()
            Assert.Equal({"Moved text", "Note"}, remaining)
        End Sub
    End Class
End Namespace
