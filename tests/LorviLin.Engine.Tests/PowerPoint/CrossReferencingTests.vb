Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Interfaces
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Common.Wrappers
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Insertion
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Preview
Imports LorviLin.Engine.PowerPoint.CrossReferencing.Update
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' Cross-references on the PowerPoint stand-in: one inserted at the cursor as a slide link,
    ''' brought up to date when its slide moves, marked invalid when its slide is gone.
    ''' </summary>
    Public Class CrossReferencingTests
        Private ReadOnly _presentation As Presentation = New Application().Presentations.Add()

        Private Function AddSlide() As Slide
            Return _presentation.Slides.AddSlide(_presentation.Slides.Count + 1, _presentation.SlideMaster.CustomLayouts(1))
        End Function

        Private Class SlidesInventory
            Implements ISlidesInventory
            Public Property ReferenceableSlides As IEnumerable(Of IReferenceableSlide) Implements ISlidesInventory.ReferenceableSlides
        End Class

        Private Function Format(type As CrossReferenceFormatType, Optional formula As String = "") As CrossReferenceFormat
            Return New CrossReferenceFormat With {.Type = type, .CustomFormula = formula}
        End Function

        <Fact>
        Public Sub AReferenceInsertedAtTheCursorFollowsItsSlideAndIsMarkedInvalidOnceTheSlideIsGone()
            Dim textSlide = AddSlide()
            AddSlide()
            Dim target = AddSlide()
            Dim text = textSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 300, 50).TextFrame.TextRange
            text.Text = "See slide "
            text.Characters(text.Length + 1, 0).Select()

            Dim referenceable As New ReferenceableSlide(target, "Results", "")
            referenceable.Guid = Guid.NewGuid()
            Dim selection = _presentation.Application.ActiveWindow.Selection
            Call New Inserter().InsertInto(New SelectionWrapper(selection), New InsertableCrossReference(referenceable, Format(CrossReferenceFormatType.SlideNumber)))
            Assert.Equal("See slide " & HyperlinkCreator.CrossReferenceMark & "3", text.Text)

            target.MoveTo(2)
            Dim inventory As New SlidesInventory With {.ReferenceableSlides = {New ReferenceableSlide(target, "Results", "")}}
            Call New Updater(New PresentationCrossReferences(_presentation), inventory).Update()
            Assert.Equal("See slide " & HyperlinkCreator.CrossReferenceMark & "2", text.Text)

            target.Delete()
            inventory.ReferenceableSlides = {}
            Call New Updater(New PresentationCrossReferences(_presentation), inventory).Update()
            Assert.Equal("See slide " & HyperlinkCreator.CrossReferenceMark & HyperlinkWrapper.InvalidReferenceMarker, text.Text)
            Assert.IsType(Of VoidCrossReference)(New PresentationCrossReferences(_presentation).CrossReferences.Single())
        End Sub

        <Fact>
        Public Sub ACustomFormulaNamesTheSlideAndAnEmptyOneIsRefused()
            Dim slide = AddSlide()
            Dim referenceable As New ReferenceableSlide(slide, "Market", "2.1")
            Dim custom = New InsertableCrossReference(referenceable, Format(CrossReferenceFormatType.Custom, "#Name (section #SectionNumber, page #SlideNumber)"))
            Assert.Equal("Market (section 2.1, page 1)", custom.Text)
            Assert.Equal(String.Empty, New InsertableCrossReference(Nothing, Format(CrossReferenceFormatType.Name)).Text)

            Dim empty = New InsertableCrossReference(referenceable, Format(CrossReferenceFormatType.Custom, " "))
            Assert.Throws(Of EmptyCustomFormatException)(Sub() Call New Inserter().InsertInto(Nothing, empty))
        End Sub

        <Fact>
        Public Sub AReferenceGoesOnlyWhereTextCanBeTyped()
            Dim slide = AddSlide()
            Dim referenceable As New ReferenceableSlide(slide, "Results", "")
            Dim reference = New InsertableCrossReference(referenceable, Format(CrossReferenceFormatType.Name))
            slide.Select()
            Dim slidesSelected = New SelectionWrapper(_presentation.Application.ActiveWindow.Selection)
            Assert.Throws(Of InvalidSelectionException)(Sub() slidesSelected.AddCrossReference(reference))

            Dim box = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 300, 50)
            box.TextFrame.TextRange.Text = "Go to "
            box.Select()
            Call New SelectionWrapper(_presentation.Application.ActiveWindow.Selection).AddCrossReference(reference)
            Assert.Equal("Go to " & HyperlinkCreator.CrossReferenceMark & "Results", box.TextFrame.TextRange.Text)
        End Sub

        <Fact>
        Public Sub TheScreenTipKeepsGuidAndFormatAndTheSubAddressTheSlideId()
            Dim guid As Guid = Guid.NewGuid()
            Dim tip = ScreenTipHelper.Create(guid, Format(CrossReferenceFormatType.Custom, "p. #SlideNumber | x"))
            Assert.True(ScreenTipHelper.IsCrossReferenceScreenTip(tip))
            Assert.Equal(guid, ScreenTipHelper.GetGuid(tip))
            Assert.Equal("p. #SlideNumber | x", ScreenTipHelper.GetFormat(tip).CustomFormula)
            Assert.Equal(CrossReferenceFormatType.SlideNumber, ScreenTipHelper.GetFormat(ScreenTipHelper.ReplaceFormat(tip, Format(CrossReferenceFormatType.SlideNumber))).Type)
            Assert.False(ScreenTipHelper.IsCrossReferenceScreenTip("Invalid reference"))
            Assert.False(ScreenTipHelper.IsCrossReferenceScreenTip(Nothing))

            Assert.Equal(259, SubAddressHelper.GetSlideId("259,4,Title"))
            Assert.Equal("300,4,Title", SubAddressHelper.ReplaceSlideId("259,4,Title", 300))
            Assert.Equal(0, SubAddressHelper.GetSlideId("https://example.org"))
        End Sub

        <Fact>
        Public Sub ThePreviewContextStaysInTheParagraphAndIsShortened()
            Dim text = "First paragraph" & vbCr & "before the reference after it" & vbCr & "next"
            Dim start = text.IndexOf("the reference")
            Dim selectionEnd = start + "the reference".Length
            Dim left = New ContextFromTextProvider(text, start, selectionEnd, ContextSide.Left).GetContextStartIndexAndLength()
            Assert.Equal("before ", text.Substring(left.start, left.length))
            Dim right = New ContextFromTextProvider(text, selectionEnd, selectionEnd, ContextSide.Right).GetContextStartIndexAndLength()
            Assert.Equal(" after it", text.Substring(right.start, right.length))
            Dim longText = New String("a"c, 100)
            Assert.Equal(ContextFromTextProvider.MaxContextLength, New ContextFromTextProvider(longText, 100, 100, ContextSide.Left).GetContextStartIndexAndLength().length)
        End Sub
    End Class
End Namespace
