' Covers a linked slide whose source is unavailable with a visible notice built from four shapes.
' First comes a translucent grey overlay over the whole slide, then a white band near the bottom.
' Next is a text box naming the slide, its library location and its edition date, followed by an
' embedded icon above the text. The sizes are fractions of the slide master's height. Mark adds
' the shapes in stacking order, then groups them by name and brings the group to the front.
Imports System.Drawing
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.PowerPoint.DynamicParts.TextParts
Imports LorviLin.Engine.PowerpointToolbox
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Insert.Slides
    Friend Class LinkedSlideWatermarker
        Private ReadOnly _slide As Microsoft.Office.Interop.PowerPoint.Slide
        Private ReadOnly _librarySlideInfo As LibrarySlideInfo

        ''' <summary>
        ''' Loaded from the resource folder each time DrawIcon runs; AddPicture needs this file to
        ''' exist at that moment.
        ''' </summary>
        Private Shared ReadOnly Property IconFileName As String = PathHelper.Combine(LorviLin.Common.Config.FileSystem.ResourceFolder, "BrokenLinkIcon.png")

        ''' <summary>
        ''' The slide master's dimensions give the full slide area that the overlay and bands span.
        ''' </summary>
        Private ReadOnly Property SlideHeight As Single
            Get
                Return _slide.Design.SlideMaster.Height
            End Get
        End Property

        Private ReadOnly Property SlideWidth As Single
            Get
                Return _slide.Design.SlideMaster.Width
            End Get
        End Property

        Public Sub New(slide As Microsoft.Office.Interop.PowerPoint.Slide, librarySlideInfo As LibrarySlideInfo)
            _slide = slide
            _librarySlideInfo = librarySlideInfo
        End Sub

        ''' <summary>
        ''' Offsets in points: BottomMargin lifts both bands above the slide's bottom edge, and
        ''' Margin sets both the text's side insets and the icon's left edge.
        ''' </summary>
        Private Const BottomMargin = 45
        Private Const Margin = 30
        Private ReadOnly _backgroundColor As Integer = RGB(255, 255, 255)

        ''' <summary>
        ''' Order matters: each shape added later lies above the earlier ones, and DrawIcon places
        ''' the icon using the text box's position.
        ''' </summary>
        Public Sub Mark()
            Dim overlay = DrawOverlay()
            Dim background = DrawWhiteRectangle()
            Dim text = DrawTextBox()
            Dim icon = DrawIcon(text)
            ' The shapes are found by the names given through SaferSetName, so each draw step must
            ' name its shape before Mark groups them.
            _slide.Shapes.Range({overlay.Name, background.Name, text.Name, icon.Name}).Group.BringToFront()
        End Sub

        Private Function DrawOverlay() As Microsoft.Office.Interop.PowerPoint.Shape
            ' Covers the whole slide with grey at 33% transparency, which dims the original
            ' content.
            Dim overlay = _slide.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, 0.0F, 0.0F, SlideWidth, SlideHeight)
            ApplyBackgroundColor(overlay, RGB(197, 197, 197), 0.33F)
            overlay.SaferSetName("Broken link overlay")
            Return overlay
        End Function

        Private Function DrawWhiteRectangle() As Microsoft.Office.Interop.PowerPoint.Shape
            ' For a slide 540 points high, the band is 337.5 high with its top at 540 − 337.5 − 45
            ' = 157.5, so it ends 45 points above the bottom edge.
            Dim relativeHeight As Double = SlideHeight / 1.6
            Dim relativeTop As Double = SlideHeight - relativeHeight - BottomMargin
            Dim center = _slide.Shapes.AddShape(Microsoft.Office.Core.MsoAutoShapeType.msoShapeRectangle, 0.0F, CType(relativeTop, Single), SlideWidth,
                                                CType(relativeHeight, Single))
            ApplyBackgroundColor(center, _backgroundColor)
            center.SaferSetName("Broken link background")
            Return center
        End Function

        ''' <summary>
        ''' Sets a solid fill; transparency defaults to 0, which makes the shape fully opaque.
        ''' </summary>
        Private Shared Sub ApplyBackgroundColor(shape As Microsoft.Office.Interop.PowerPoint.Shape, color As Integer, Optional transparency As Single = 0.0F)
            shape.Fill.Solid()
            shape.Fill.ForeColor.RGB = color
            shape.Fill.Transparency = transparency
        End Sub

        Private Function DrawTextBox() As Microsoft.Office.Interop.PowerPoint.Shape
            ' The localized template receives the slide name, library location and edition date in
            ' that order.
            Dim message = String.Format(LorviLin.Common.Language.Messages.LibraryV2.Insert.LinkedSlideSourceUnavailable, _librarySlideInfo.SlideName, _librarySlideInfo.LocationInLibV2, _librarySlideInfo.EditionDate.ToLocalDisplayableTime)
            Dim relativeHeight = 0.4F * SlideHeight
            ' On a 540-point slide the box is 216 high at top 279, so it shares its bottom edge
            ' with the white band and sits inside it.
            Dim relativeTop = SlideHeight - relativeHeight - BottomMargin
            Dim messageBox = _slide.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, 0.0F, relativeTop, SlideWidth, relativeHeight)
            ApplyBackgroundColor(messageBox, _backgroundColor)
            messageBox.TextFrame2.TextRange.Font.Name = "SegoeUI"
            messageBox.TextFrame2.TextRange.Font.Size = 14
            messageBox.TextFrame2.MarginLeft = Margin
            messageBox.TextFrame2.MarginRight = Margin
            messageBox.SetText(message)
            TextFontFormatter.Format(messageBox)
            messageBox.SaferSetName("Broken link message")

            ' Only the first paragraph of the message is recoloured light grey; the rest keeps the
            ' colour set by TextFontFormatter.
            Dim paragraph = messageBox.GetNonEmptyTextRangeOrNothing.ParagraphList().Item(0)
            paragraph.Font.Color.RGB = RGB(177, 177, 177)
            Return messageBox
        End Function

        Private Function DrawIcon(message As Microsoft.Office.Interop.PowerPoint.Shape) As Microsoft.Office.Interop.PowerPoint.Shape
            ' Every empty placeholder gets a single space before the picture is inserted, so the
            ' icon is added as a free shape rather than dropped into an empty placeholder.
            FillEmptyPlaceholders()
            ' LinkToFile false and SaveWithDocument true embed the image in the presentation
            ' instead of linking to the resource file.
            Dim icon = _slide.Shapes.AddPicture(LinkedSlideWatermarker.IconFileName, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, message.Left, message.Top)
            icon.SaferSetName("Broken link icon")
            ' The icon is aligned with the text's left inset and sits 90 points above the text
            ' box, so with a height of 70 there is a 20-point gap; on a 540-point slide its top is
            ' at 189, inside the white band.
            icon.Left = Margin
            icon.Height = 70
            icon.Top = message.Top - 90
            Return icon
        End Function

        Private Sub FillEmptyPlaceholders()
            For Each placeholder In _slide.PlaceholderList()
                If String.IsNullOrEmpty(placeholder.Text) Then
                    placeholder.SetText(" ")
                End If
            Next
        End Sub
    End Class
End Namespace
