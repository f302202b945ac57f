' Builds one sample-document slide that shows the presentation's color theme. It holds a row of
' theme color swatches, rows of custom color swatches, two hyperlink-colored labels along the
' bottom, and a bitmap preview of the color picker on the right. ExecuteAsync appends the slide
' with the given layout and lets ColorBoxes draw the native shapes. ColorThemeDropDownPreview then
' paints theme and custom colors onto a resource image and inserts it as a picture. The two parts
' share geometry: custom swatches stop short of the preview's left edge, and both start at
' SecondRowTop.
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.CachedColors
Imports LorviLin.Engine.PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Office
Imports ColorConverter = LorviLin.Common.Style.Colors.ColorConverter

Namespace PowerPoint.Integrator.SampleDocument.SampleDocumentOperations

#Region "Namespace Imports"


#End Region

''' <summary>
''' One instance keeps the layout and a geometry snapshot, and each ExecuteAsync call appends one
''' new slide.
''' </summary>
Public Class AddColorThemeSlide
    Implements ISampleDocumentOperation

#Region "Fields"

    Private ReadOnly _titleOnlyLayout As CustomLayout

    ''' <summary>
    ''' Created once in the constructor, so it keeps the slide size read at construction time, while
    ''' ExecuteAsync reads the size again when it positions the preview.
    ''' </summary>
    Private ReadOnly _colorBoxes As ColorBoxes

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read from whichever presentation is active at the moment of each call, which need not be the
    ''' presentation passed to ExecuteAsync.
    ''' </summary>
    Private Shared ReadOnly Property SlideWidth As Single
        Get
            Return Engine.PowerPoint.Application.ActivePresentation.PageSetup.SlideWidth
        End Get
    End Property

    Private Shared ReadOnly Property SlideHeight As Single
        Get
            Return Engine.PowerPoint.Application.ActivePresentation.PageSetup.SlideHeight
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(titleOnlyLayout As CustomLayout)
        _titleOnlyLayout = titleOnlyLayout
        _colorBoxes = New ColorBoxes(SlideWidth, SlideHeight, ColorThemeDropDownPreview.PreviewWidth)
    End Sub

#End Region

#Region "Nested Types"

    ''' <summary>
    ''' Lays out native shapes for the swatches in points from the slide's top-left corner; each
    ''' color swatch is a 60-point square with a name label and a hex code label stacked above it.
    ''' </summary>
    Private Class ColorBoxes

#Region "Constants"

        Private Const MarginTop = 100
        Private Const MarginLeft = 50
        ''' <summary>
        ''' Public because ExecuteAsync uses it to place the preview picture's left edge.
        ''' </summary>
        Public Const MarginRight = 80
        Private Const MarginBottom = 25
        Private Const MarginRightColorTheme = 50
        Private Const ColorBoxSize = 60
        Private Const HorizontalSpacingBetweenBoxes = 10
        Private Const HorizontalSpacingBoxColorTheme = 55
        Private Const VerticalSpacingBetweenBoxes = 35
        ''' <summary>
        ''' Used as the horizontal step from one swatch's left edge to the next: 60 points of box
        ''' plus 10 of gap.
        ''' </summary>
        Private Const VerticalSpacingBetweenThemeCustomBoxes = 70
        Private Const HyperlinkHeight = 55
        Private Const HyperlinkWidth = 80
        ''' <summary>
        ''' Shared with ExecuteAsync as the top of both the first custom swatch row and the preview
        ''' picture.
        ''' </summary>
        Public Const SecondRowTop = 230

#End Region

#Region "Fields"

        Private ReadOnly _previewWidth As Single

#End Region

#Region "Properties"

        Private ReadOnly Property SlideWidth As Single

        Private ReadOnly Property SlideHeight As Single

#End Region

#Region "Constructors"

        Public Sub New(slideWidth As Single, slideHeight As Single, previewWidth As Single)
            Me.SlideWidth = slideWidth
            Me.SlideHeight = slideHeight
            _previewWidth = previewWidth

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Places theme swatches left to right at top 100. Before each swatch except the last, it
        ''' checks that this one and one more still fit, so the final swatch after the loop needs no
        ''' check of its own. If room runs out, an ellipsis box takes the current slot and nothing
        ''' more is drawn. With a 960-point-wide slide, maxWidth is 880 and the test passes for
        ''' lefts 50 through 750, eleven slots.
        ''' </summary>
        Private Sub CreateThemeColorBoxes(colorSlide As Slide)
            Dim left = MarginLeft
            Dim maxWidth = SlideWidth - MarginRight
            ' Indexes are 1-based here and map to ElementAt(index - 1); with N indexes in the
            ' provider, the swatches cover positions 1 through N - 2.
            Dim lastOfficeThemeColorIndex = PresentationThemeColorsProviderWithoutHyperLinkColor.ThemeColorIndexes.Count - 2 ' to exclude hyperlinks
            For i = 1 To lastOfficeThemeColorIndex - 1
                If TwoColorBoxesFitInLine(left, maxWidth) Then
                    CreateColorBox(colorSlide, i, left)
                    left += VerticalSpacingBetweenThemeCustomBoxes
                Else
                    CreateEllipsisColorBox(colorSlide, left, MarginTop)
                    Return
                End If
            Next

            CreateColorBox(colorSlide, lastOfficeThemeColorIndex, left)
        End Sub

        ''' <summary>
        ''' Checks that one more row plus the hyperlink strip and bottom margin still fit after this
        ''' row: from top 230 that is 230 + 60 + 35 + 60 + 35 + 55 + 25 = 500, so a 540-point-tall
        ''' slide passes and a 500-point one does not, because the comparison is strict.
        ''' </summary>
        Private Function NewCustomRowFitInSlide(top As Single) As Boolean

            Dim boxColorTheme = top + ColorBoxSize + VerticalSpacingBetweenBoxes + ColorBoxSize + VerticalSpacingBetweenBoxes
            Dim hyperlink = boxColorTheme + HyperlinkHeight

            Return hyperlink + MarginBottom < SlideHeight
        End Function

        ''' <summary>
        ''' True when a box at left and a second box 10 points after it both end within maxWidth,
        ''' i.e. left + 130 &lt;= maxWidth.
        ''' </summary>
        Private Shared Function TwoColorBoxesFitInLine(left As Integer, maxWidth As Single) As Boolean
            Return left + ColorBoxSize + HorizontalSpacingBetweenBoxes + ColorBoxSize <= maxWidth
        End Function

        ''' <summary>
        ''' Both labels sit in the bottom strip that NewCustomRowFitInSlide reserves; the second
        ''' starts 90 points after the first, leaving 10 points after the 80-point-wide first box.
        ''' </summary>
        Private Sub CreateBothHyperlinkBoxes(colorSlide As Slide)
            Dim left = MarginLeft
            CreateHyperlinkBox(colorSlide, left, 20, "Hyperlink", MsoThemeColorIndex.msoThemeColorHyperlink)
            left += 90
            CreateHyperlinkBox(colorSlide, left, 13, "Followed Hyperlink", MsoThemeColorIndex.msoThemeColorFollowedHyperlink)
        End Sub

        ''' <summary>
        ''' Builds the name label at top 70, the hex label at 88 and the swatch at 100, all 60
        ''' points wide at the given left.
        ''' </summary>
        Private Shared Sub CreateColorBox(colorSlide As Slide, index As Integer, left As Integer)
            Dim nameShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, 70, 60, 20)
            Dim colorCodeShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, 88, 60, 10)
            Dim colorBoxShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, 100, 60, 60)

            nameShape.TextEffect.Alignment = MsoTextEffectAlignment.msoTextEffectAlignmentCentered
            nameShape.SetText("Color " & index)
            ApplyDefaultStyleToNameShape(nameShape)

            ' The fill takes a theme color reference rather than a fixed RGB value.
            colorBoxShape.Fill.ForeColor.ObjectThemeColor = PresentationThemeColorsProviderWithoutHyperLinkColor.ThemeColorIndexes.ElementAt(index - 1)
            ApplyDefaultStyleToColorBox(colorBoxShape)

            ' Must run after the fill is set, because the hex text is read back from the swatch's
            ' fill RGB.
            ApplyDefaultStyleToColorCode(colorCodeShape, colorBoxShape)
        End Sub

        ''' <summary>
        ''' Same stack as CreateColorBox but placed relative to top (name 30 points above, hex code
        ''' 12 above), with a fixed RGB fill taken from customColors(index - 1).
        ''' </summary>
        Private Sub CreateCustomColorBox(colorSlide As Slide, customColors As List(Of Color), index As Integer, left As Integer, top As Integer)
            Dim nameShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, top - 30, 70, 20)
            Dim colorCodeShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, top - 12, 60, 10)
            Dim colorBoxShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, top, 60, 60)

            nameShape.SetText("Custom " & index)
            ApplyDefaultStyleToNameShape(nameShape)

            Dim customColor = customColors(index - 1)
            ' RGB packs the three components into the integer color value the fill expects.
            colorBoxShape.Fill.ForeColor.RGB = RGB(customColor.R, customColor.G, customColor.B)
            ApplyDefaultStyleToColorBox(colorBoxShape)

            ApplyDefaultStyleToColorCode(colorCodeShape, colorBoxShape)
        End Sub

        ''' <summary>
        ''' Marks that more colors exist than were drawn: a plain rectangle holding an ellipsis
        ''' character, with an "And more" label 33 points above it and no hex code or outline
        ''' styling.
        ''' </summary>
        Private Sub CreateEllipsisColorBox(colorSlide As Slide, left As Integer, top As Integer)
            Dim nameShape = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, top - 33, 60, 25)
            nameShape.SetText("And more")
            ApplyDefaultStyleToNameShape(nameShape)

            Dim colorBoxShape = colorSlide.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, left, top, 60, 60)
            colorBoxShape.SetText("…")
        End Sub

        Private Sub CreateHyperlinkBox(colorSlide As Slide, left As Integer, textMarginTop As Integer, name As String, msoThemeColorHyperlink As MsoThemeColorIndex)
            ' Places the label so its bottom edge sits MarginBottom above the slide's bottom.
            Dim shapeHyperlink = colorSlide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, SlideHeight - MarginBottom - HyperlinkHeight, HyperlinkWidth, HyperlinkHeight)

            shapeHyperlink.SetText(name)
            ApplyDefaultHyperlinkStyle(shapeHyperlink)

            ' Set after ApplyDefaultHyperlinkStyle, so the theme color passed in here is the font
            ' color that remains.
            shapeHyperlink.TextFrame.MarginTop = textMarginTop
            shapeHyperlink.TextFrame.TextRange.Font.Color.ObjectThemeColor = msoThemeColorHyperlink
            shapeHyperlink.TextEffect.Alignment = MsoTextEffectAlignment.msoTextEffectAlignmentCentered
            shapeHyperlink.Fill.ForeColor.ObjectThemeColor = MsoThemeColorIndex.msoThemeColorBackground1
        End Sub

        Private Shared Sub ApplyDefaultStyleToNameShape(nameShape As Shape)
            With nameShape.TextFrame.TextRange.Font
                .Size = 14
                .Name = "Arial"
                .Color.ObjectThemeColor = MsoThemeColorIndex.msoThemeColorText1
                .Bold = MsoTriState.msoFalse
            End With

            nameShape.TextEffect.Alignment = MsoTextEffectAlignment.msoTextEffectAlignmentCentered
        End Sub

        ''' <summary>
        ''' Gives the swatch a solid black outline; the RGB value 0 is black.
        ''' </summary>
        Private Shared Sub ApplyDefaultStyleToColorBox(shape As Shape)
            shape.Line.DashStyle = MsoLineDashStyle.msoLineSolid
            shape.Line.ForeColor.RGB = 0
        End Sub

        Private Shared Sub ApplyDefaultStyleToColorCode(colorCode As Shape, colorBox As Shape)
            Dim colorCodeHtml = ColorConverter.ConvertRgbToHtml(colorBox.Fill.ForeColor.RGB)
            colorCode.SetText(colorCodeHtml.ToString())

            With colorCode.TextFrame.TextRange.Font
                .Size = 9
                .Name = "Arial"
                .Color.ObjectThemeColor = MsoThemeColorIndex.msoThemeColorText1
            End With

            colorCode.TextEffect.Alignment = MsoTextEffectAlignment.msoTextEffectAlignmentCentered
        End Sub

        ''' <summary>
        ''' Links the text to the configured website address, then sets font, centering and a
        ''' background-1 fill.
        ''' </summary>
        Private Shared Sub ApplyDefaultHyperlinkStyle(shapeFollowedHyperlink As Shape)
            With shapeFollowedHyperlink.TextFrame.TextRange
                .Hyperlink().Address = Common.Config.EndPoints.LorviLinWebsiteEnglishAddress
                .Font.Size = 14
                .Font.Name = "Arial"
                .ParagraphFormat.Alignment = PpParagraphAlignment.ppAlignCenter
                .ParagraphFormat.BaseLineAlignment = PpBaselineAlignment.ppBaselineAlignCenter
            End With

            shapeFollowedHyperlink.Fill.ForeColor.ObjectThemeColor = MsoThemeColorIndex.msoThemeColorBackground1
        End Sub

#End Region

        ''' <summary>
        ''' Order matters: theme row first, then custom rows, then the bottom labels; the custom
        ''' rows use NewCustomRowFitInSlide to stay clear of that bottom strip.
        ''' </summary>
        Public Async Function CreateColoredShapesFromThemeAsync(colorSlide As Slide) As Task
            CreateThemeColorBoxes(colorSlide)
            Await CreateCustomColorBoxesAsync(colorSlide)
            CreateBothHyperlinkBoxes(colorSlide)
        End Function

        ''' <summary>
        ''' Fills rows from SecondRowTop and stops each row at maxWidth. Each loop step checks for
        ''' room for two boxes. When a row is full, the current box still goes at the row's end and
        ''' the next row starts at MarginLeft, 95 points lower, provided a further row and the
        ''' hyperlink strip fit. Otherwise an ellipsis replaces the rest. With no colors nothing is
        ''' drawn; with one color the loop is skipped and its box lands at left 50.
        ''' </summary>
        Private Async Function CreateCustomColorBoxesAsync(colorSlide As Slide) As Task

            Dim left = MarginLeft

            Dim customColors = Await GetCustomColorsAsync(colorSlide)
            ' maxWidth = SlideWidth - 50 - 155 - 55 = SlideWidth - 260, while ExecuteAsync puts
            ' the preview's left edge at SlideWidth - 235, so swatches end at least 25 points
            ' before the picture.
            Dim maxWidth = SlideWidth - MarginLeft - _previewWidth - HorizontalSpacingBoxColorTheme
            Dim top = SecondRowTop

            For i = 1 To customColors.Count - 1
                If TwoColorBoxesFitInLine(left, maxWidth) Then
                    CreateCustomColorBox(colorSlide, customColors, i, left, top)
                    left += VerticalSpacingBetweenThemeCustomBoxes
                ElseIf NewCustomRowFitInSlide(top) Then
                    CreateCustomColorBox(colorSlide, customColors, i, left, top)
                    ' Moves down by one box plus one gap, 95 points, e.g. from 230 to 325.
                    top += VerticalSpacingBetweenBoxes + ColorBoxSize
                    left = MarginLeft
                Else
                    CreateEllipsisColorBox(colorSlide, left, top)
                    Exit Function
                End If
            Next

            ' Places the final custom color without its own fit check, relying on the two-box test
            ' made at the previous step.
            If customColors.Any() Then
                CreateCustomColorBox(colorSlide, customColors, customColors.Count, left, top)
            End If
        End Function

    End Class

    ''' <summary>
    ''' Draws theme and custom colors as 12-point squares on a 17-point pitch onto the resource PNG
    ''' loaded into memory, then inserts the result as a picture at the stored slide position.
    ''' </summary>
    Private Class ColorThemeDropDownPreview

#Region "Constants"

        Private Const BoxSize As Single = 12
        Private Const SpacingBetweenBoxes As Single = 5
        Private Const FirstRowTop As Single = 58
        Private Const ColorVariationTop As Single = 84
        Private Const CustomColorsTop As Single = 194
        ''' <summary>
        ''' Public so the outer class can reserve this width both in the custom row limit and in the
        ''' preview's left position.
        ''' </summary>
        Public Const PreviewWidth As Single = 155

#End Region

#Region "Fields"

        Private ReadOnly _left As Single
        Private ReadOnly _top As Single

#End Region

#Region "Constructors"

        Public Sub New(left As Single, top As Single)
            _left = left
            _top = top
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Writes the drawn image to a temporary PNG and inserts it embedded rather than linked;
        ''' the temporary file is disposed after AddPicture returns.
        ''' </summary>
        Private Sub InsertInSlide(colorSlide As Slide, preview As Image)
            Using temporaryFile = New TemporaryFile(".png")
                Dim path = temporaryFile.Path
                preview.Save(path)
                colorSlide.Shapes.AddPicture(path, MsoTriState.msoFalse, MsoTriState.msoTrue, _left, _top)
            End Using
        End Sub

        ''' <summary>
        ''' Reads theme colors through a cache built over the provider that leaves out hyperlink
        ''' colors, and returns the cached list.
        ''' </summary>
        Private Shared Function GetBaseThemeColors(colorSlide As Slide) As List(Of Color)
            Dim colorCachedData As ICachedColors = New ThemeCachedColors(New PresentationThemeColorsProviderWithoutHyperLinkColor(colorSlide.TryGetParentPresentation()))

            colorCachedData.UpdateAsync()

            Return colorCachedData.GetCachedData()
        End Function

        ''' <summary>
        ''' Draws a light-gray frame 12 wide and 61 tall from top 84, then five tinted fills inside
        ''' it. Each fill starts at left + 1, is 11 wide, and sits at tops 85, 97, 109, 121 and 133,
        ''' so the last ends at 145, the frame's bottom.
        ''' </summary>
        Private Shared Sub DrawColorVariationColumn(bitmapGraphics As Graphics, color As Color, left As Single)
            Dim top As Single = ColorVariationTop

            PenDrawRectangle(bitmapGraphics, left, top, BoxSize, 5 * BoxSize + 1)

            top += 1

            For variationIndex = 1 To 5
                Dim colorVariation = GetTintedRgb(color, variationIndex)

                BrushFillRectangle(colorVariation, bitmapGraphics, left + 1, top, BoxSize - 1, BoxSize)

                top += BoxSize
            Next
        End Sub

        Private Shared Sub DrawRectangleWithBorder(bitmapGraphics As Graphics, color As Color, left As Single, top As Single)
            BrushFillRectangle(color, bitmapGraphics, left, top, BoxSize, BoxSize)
            PenDrawRectangle(bitmapGraphics, left, top, BoxSize, BoxSize)
        End Sub

        ''' <summary>
        ''' Converts to HSL, lets OfficeThemeColors pick and apply the brightness for this variation
        ''' index, then converts back to RGB.
        ''' </summary>
        Private Shared Function GetTintedRgb(baseThemeColor As Color, brightnessIndex As Integer) As Color
            Dim baseHSL = ColorConverter.RgbToHsl(baseThemeColor)
            Dim brightness = OfficeThemeColors.SelectBrightness(baseHSL, brightnessIndex)
            Dim tintedHSL = OfficeThemeColors.ApplyBrightness(baseHSL, brightness)

            Return ColorConverter.HslToRgb(tintedHSL)
        End Function

        Private Shared Sub PenDrawRectangle(bitmapGraphics As Graphics, left As Single, top As Single, width As Single, height As Single)
            Using pen = New Pen(Color.LightGray)
                bitmapGraphics.DrawRectangle(pen, left, top, width, height)
            End Using
        End Sub

        Private Shared Sub BrushFillRectangle(baseThemeColor As Color, bitmapGraphics As Graphics, left As Single, top As Single, width As Single, height As Single)
            Using solidBrush = New SolidBrush(baseThemeColor)
                bitmapGraphics.FillRectangle(solidBrush, left, top, width, height)
            End Using
        End Sub

#End Region

        ''' <summary>
        ''' Draws one column per theme color at x = 5, 22, 39 and so on: a bordered swatch at top 58
        ''' with its five variations below. The graphics object is released before the image is
        ''' saved, and saving goes to a temporary file, so the resource PNG that Image.FromFile
        ''' keeps open is left unchanged.
        ''' </summary>
        Public Async Function CreateAsync(colorSlide As Slide) As Task
            Dim themeColors = GetBaseThemeColors(colorSlide)

            Dim sourcePath = IO.Path.Combine(Common.Config.FileSystem.ResourceFolder, "SampleDocumentColors.png")
            Using preview = Image.FromFile(sourcePath)
                Using bitmapGraphics = Graphics.FromImage(preview)

                    Dim left As Single = 5

                    For i = 1 To themeColors.Count

                        Dim color As Color = themeColors(i - 1)

                        DrawRectangleWithBorder(bitmapGraphics, color, left, FirstRowTop)
                        DrawColorVariationColumn(bitmapGraphics, color, left)

                        left += 17
                    Next

                    Await CustomColorImageAsync(bitmapGraphics, colorSlide)


                End Using
                InsertInSlide(colorSlide, preview)
            End Using
        End Function

        ''' <summary>
        ''' Lays custom colors in rows of ten from top 194. After every tenth swatch, left resets to
        ''' 5 and top moves down 17, so the eleventh color lands at (5, 211).
        ''' </summary>
        Private Shared Async Function CustomColorImageAsync(bitmapGraphics As Graphics, colorSlide As Slide) As Task
            Dim customThemeColors = Await GetCustomColorsAsync(colorSlide)
            Dim top As Single = CustomColorsTop
            Dim left As Single = 5
            For i = 1 To customThemeColors.Count
                Dim color = customThemeColors(i - 1)

                DrawRectangleWithBorder(bitmapGraphics, color, left, top)

                left += 17

                If i Mod 10 = 0 Then
                    left = 5
                    top += 17
                End If
            Next
        End Function

    End Class

#End Region

#Region "Methods"

    ''' <inheritdoc cref="ISampleDocumentOperation"/>
    Public Async Function ExecuteAsync(dispatcher As IThreadDispatcher, newPresentation As Presentation) As Task Implements ISampleDocumentOperation.ExecuteAsync
        Dim dropDownPreview As ColorThemeDropDownPreview

        ' Appends the slide after the last existing one.
        Dim colorSlide = newPresentation.Slides.AddSlide(newPresentation.Slides.Count + 1, _titleOnlyLayout)
        colorSlide.SetTitle(Messages.Instance.SampleDocumentPPT.ColorTheme, PpParagraphAlignment.ppAlignLeft)

        Await _colorBoxes.CreateColoredShapesFromThemeAsync(colorSlide)

        ' Left edge at SlideWidth - 80 - 155 = SlideWidth - 235, top 230, level with the first
        ' custom swatch row.
        dropDownPreview = New ColorThemeDropDownPreview(SlideWidth - ColorBoxes.MarginRight - ColorThemeDropDownPreview.PreviewWidth, ColorBoxes.SecondRowTop)

        ' Runs the preview drawing and picture insertion through the dispatcher and waits for them
        ' to finish before the info text boxes are added.
        Await dispatcher.DispatchAsync(Function() dropDownPreview.CreateAsync(colorSlide))

        ' The value returned here plus 10 points becomes the top of the comment info box.
        Dim lastCheckInfoTextboxTop = SampleDocumentCreator.CreateCheckInfoTextBox(colorSlide, Messages.Instance.SampleDocumentPPT.ColorThemeSlideCheckInfo, 0)

        Call SampleDocumentCreator.CreateCommentInfoTextBox(colorSlide, lastCheckInfoTextboxTop + 10)
    End Function

    ''' <summary>
    ''' Used by both nested classes. Each call builds a new provider over the slide's parent
    ''' presentation, so custom colors are fetched once for the swatches and again for the preview.
    ''' </summary>
    Private Shared Async Function GetCustomColorsAsync(colorSlide As Slide) As Task(Of List(Of Color))
        Dim presentationColorsProvider = New PresentationColorsProvider(CType(colorSlide.Parent, Presentation), New OpenXmlClipboardRetriever())
        Dim customColors = Await presentationColorsProvider.GetCustomColorsAsync()
        Return customColors
    End Function

#End Region

End Class

End Namespace
