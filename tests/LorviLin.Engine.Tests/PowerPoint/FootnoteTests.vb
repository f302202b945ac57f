Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Footnotes
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' Footnotes on the PowerPoint stand-in, refreshed as the agenda refresh does it.
    ''' </summary>
    Public Class FootnoteTests
        Private ReadOnly _presentation As Presentation = New Application().Presentations.Add()
        Private ReadOnly _slide As Slide
        Private ReadOnly _format As New SimpleFootnoteFormat()

        Public Sub New()
            _slide = _presentation.Slides.AddSlide(1, _presentation.SlideMaster.CustomLayouts(1))
        End Sub

        ''' <summary>
        ''' A text box whose text ends with the given marker, formatted as a footnote marker when
        ''' asked.
        ''' </summary>
        Private Function AddText(top As Single, text As String, marker As String, formatted As Boolean) As TextRange
            Dim range = _slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 50, top, 400, 40).TextFrame.TextRange
            range.Text = text & marker
            If formatted Then _format.ApplyFontFormatting(range.Characters(text.Length + 1, marker.Length))
            Return range
        End Function

        <Fact>
        Public Sub RefreshNumbersMarkersInReadingOrderAndReordersTheEntries()
            FootnoteOptions.EnableFootnotes(_presentation)
            Dim lower = AddText(200, "Costs ", "(1)", True)
            Dim upper = AddText(100, "Sales ", "(2)", True)
            Dim notAMarker = AddText(300, "Item ", "(7)", False)
            Dim footnoteShape = _slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 50, 480, 800, 30)
            footnoteShape.TextFrame.TextRange.Text = $"{_format.FormatShape(1)} Costs source {_format.FormatShape(2)} Sales source"
            FootnoteModule.SetFootnotesShape(_presentation, footnoteShape)

            Call New RefreshFootnotes(_presentation).Execute(Nothing)

            Assert.Equal("Sales (1)", upper.Text)
            Assert.Equal("Costs (2)", lower.Text)
            Assert.Equal("Item (7)", notAMarker.Text)
            Assert.Equal($"{_format.FormatShape(1)} Sales source {_format.FormatShape(2)} Costs source", footnoteShape.TextFrame.TextRange.Text)
            Assert.True(_format.IsFontFormatting(upper.Characters(7, 3)))
        End Sub

        <Fact>
        Public Sub RefreshWithFootnotesDisabledOrNoMarkerLeavesNoFootnoteShape()
            AddText(100, "Sales ", "(1)", True)
            FootnoteModule.InsertFootnoteShape(_slide)

            Call New RefreshFootnotes(_presentation).Execute(Nothing)
            Assert.Null(FootnoteModule.GetFootnoteShape(_slide))

            FootnoteOptions.EnableFootnotes(_presentation)
            Dim emptySlide = _presentation.Slides.AddSlide(2, _presentation.SlideMaster.CustomLayouts(1))
            FootnoteModule.InsertFootnoteShape(emptySlide)
            Call New RefreshFootnotes(_presentation).Execute(Nothing)
            Assert.Null(FootnoteModule.GetFootnoteShape(emptySlide))
            Assert.Equal($"{_format.FormatShape(1)}", FootnoteModule.GetFootnoteShape(_slide).TextFrame.TextRange.Text)
        End Sub
    End Class
End Namespace
