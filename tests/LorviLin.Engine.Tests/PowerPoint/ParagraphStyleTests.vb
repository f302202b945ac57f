Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Paragraph
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.PowerPoint.SlideConverter.MigrationOperations.ParagraphStyleConversion
Imports Xunit

Namespace PowerPoint
    ''' <summary>
    ''' Paragraph styles on the PowerPoint stand-in: the applier chain the engine builds for
    ''' ApplyParagraphStyle, and the slide converter's choice of a destination style per bullet level.
    ''' </summary>
    Public Class ParagraphStyleTests
        Private ReadOnly _presentation As Presentation = New Application().Presentations.Add()

        Private Function NewParagraph(text As String, indent As Integer, bullet As PpBulletType) As TextRange
            Dim slide = _presentation.Slides.AddSlide(_presentation.Slides.Count + 1, _presentation.SlideMaster.CustomLayouts(5))
            Dim range = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, 0, 0, 300, 50).TextFrame.TextRange
            range.Text = text
            range.IndentLevel = indent
            range.ParagraphFormat.Bullet.Type = bullet
            Return range
        End Function

        <Fact>
        Public Sub TheEngineChainAppliesTheStyleAndKeepsEmphasisLinkAndBaseline()
            Dim reference = NewParagraph("Level two", 2, PpBulletType.ppBulletUnnumbered)
            reference.Font.Name = "Georgia"
            reference.Font.Size = 14
            reference.ParagraphFormat.SpaceBefore = 6
            Dim style As New ParagraphStyle(reference)

            Dim target = NewParagraph("My text", 1, PpBulletType.ppBulletNone)
            target.Font.Bold = MsoTriState.msoTrue
            target.Font.BaselineOffset = 0.3F
            target.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Address = "https://example.org/"

            Dim applier As IParagraphStyleApplier = New FontBaselineOffsetPreserver(New FontStylePreserver(New LinkPreserver(New ParagraphStyleCopier())))
            applier.ApplyTo(target, style)

            Assert.Equal(2, target.IndentLevel)
            Assert.Equal(PpBulletType.ppBulletUnnumbered, target.ParagraphFormat.Bullet.Type)
            Assert.Equal("Georgia", target.Font.Name)
            Assert.Equal(14.0F, target.Font.Size)
            Assert.Equal(6.0F, target.ParagraphFormat.SpaceBefore)
            Assert.Equal(MsoTriState.msoTrue, target.Font.Bold)
            Assert.Equal(0.3F, target.Font.BaselineOffset)
            Assert.Equal("https://example.org/", target.ActionSettings(PpMouseActivation.ppMouseClick).Hyperlink.Address)
        End Sub

        <Fact>
        Public Sub ALayoutGivesTheStylesOfItsBodyPlaceholdersOnly()
            Dim layout = _presentation.SlideMaster.CustomLayouts(2)
            layout.Shapes.AddPlaceholder(PpPlaceholderType.ppPlaceholderTitle).TextFrame.TextRange.Text = "Title"
            layout.Shapes.AddPlaceholder(PpPlaceholderType.ppPlaceholderBody).TextFrame.TextRange.Text = "First" & vbCr & "Second"

            Assert.Equal(2, ParagraphStyle.FromCustomLayout(layout).Count)
            Assert.Empty(ParagraphStyle.FromCustomLayout(_presentation.SlideMaster.CustomLayouts(5)))
        End Sub

        <Fact>
        Public Sub ABulletLevelTakesTheLayoutStyleAtThatDepthThenTheMasters()
            Dim layoutStyles = New List(Of ParagraphStyle) From {
                New ParagraphStyle(NewParagraph("b", 2, PpBulletType.ppBulletUnnumbered)),
                New ParagraphStyle(NewParagraph("a", 1, PpBulletType.ppBulletUnnumbered)),
                New ParagraphStyle(NewParagraph("plain", 3, PpBulletType.ppBulletNone))}
            Dim masterStyles = New List(Of ParagraphStyle) From {
                New ParagraphStyle(NewParagraph("m1", 1, PpBulletType.ppBulletUnnumbered)),
                New ParagraphStyle(NewParagraph("m2", 2, PpBulletType.ppBulletPicture))}

            ' Levels count the bulleted styles by indent; deeper levels reuse the deepest one.
            Assert.Equal(1, BulletLevelToParagrahStyleMapping.GetMatchingStyleForBulletLevel(0, layoutStyles, masterStyles).IndentLevel)
            Assert.Same(layoutStyles(0), BulletLevelToParagrahStyleMapping.GetMatchingStyleForBulletLevel(5, layoutStyles, masterStyles))
            ' A layout without bulleted paragraphs falls back on the master.
            Dim noBullets = New List(Of ParagraphStyle) From {layoutStyles(2)}
            Assert.Same(masterStyles(1), BulletLevelToParagrahStyleMapping.GetMatchingStyleForBulletLevel(1, noBullets, masterStyles))
            ' Nothing bulleted anywhere: no style.
            Assert.Null(BulletLevelToParagrahStyleMapping.GetMatchingStyleForBulletLevel(1, noBullets, New List(Of ParagraphStyle)))
        End Sub
    End Class
End Namespace
