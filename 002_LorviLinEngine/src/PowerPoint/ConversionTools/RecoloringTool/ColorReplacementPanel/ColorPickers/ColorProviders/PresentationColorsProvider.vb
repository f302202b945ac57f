' Gathers the colors a PowerPoint presentation uses by exporting its slides as Open XML into a
' memory stream and reading shape fills, text-run colors, outlines and the theme's custom colors.
' The slide walk builds, for each slide part, a lookup from scheme color names to RGB: the theme
' scheme plus bg1, bg2, tx1 and tx2 resolved through the master's color map. It then hands the
' slide's shape tree to a callback that appends to three lists shared across all slides. Each
' color comes from an explicit hex value or a scheme reference, adjusted by luminance modulation
' and offset, and the lists are deduplicated with default colors dropped. Custom colors come from
' a second export, and any exception yields empty lists.
Imports System.Drawing
Imports System.IO
Imports System.Threading.Tasks
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Presentation
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Style.Colors
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml
Imports LorviLin.Engine.PowerPoint.Helpers.OpenXml.OpenXmlOutlineWrappers
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports Drawing = DocumentFormat.OpenXml.Drawing
Imports ColorConverter = LorviLin.Common.Style.Colors.ColorConverter

Namespace PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders

    Public Class PresentationColorsProvider
        Implements IPresentationColorsProvider

        Private ReadOnly _presentation As Microsoft.Office.Interop.PowerPoint.Presentation
        ''' <summary>
        ''' Produces the Open XML stream for a range of interop slides; every export in this class
        ''' goes through it.
        ''' </summary>
        Private ReadOnly _openXmlRetriever As IOpenXmlRetriever

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, openXmlRetriever As IOpenXmlRetriever)
            _presentation = presentation
            _openXmlRetriever = openXmlRetriever
        End Sub

        ''' <summary>
        ''' GetColorFromSolidFill returns the default Color for elements without a solid fill, so
        ''' those entries are removed here before duplicates are collapsed.
        ''' </summary>
        Private Shared Function GetDistinctColors(colors As List(Of Color)) As List(Of Color)
            Return colors.Where(Function(c) c <> Nothing).Distinct().ToList()
        End Function

        ''' <summary>
        ''' Called once per slide, so the caller's lists keep growing across slides until the final
        ''' deduplication.
        ''' </summary>
        Private Sub AddColorsToTheLists(tree As ShapeTree, colorScheme As Dictionary(Of String, Color), fontColors As List(Of Color), outlineColors As List(Of Color), fillColors As List(Of Color))
            fillColors.AddRange(ExtractFills(tree, colorScheme))
            fontColors.AddRange(GetColorsFromRuns(tree, colorScheme))
            outlineColors.AddRange(ExtractOutlines(tree, colorScheme))
        End Sub

        Private Function ExtractFills(tree As ShapeTree, colorScheme As Dictionary(Of String, Color)) As IEnumerable(Of Color)
            ' Yields one entry per shape and group shape, including a default Color when the
            ' element has no solid fill.
            Return tree.GetGenericDescendants(Of Shape)().Concat(tree.GetGenericDescendants(Of GroupShape)()) _
                .Select(Function(element) GetColorFromSolidFill(SolidFillOpenXmlElementWrapperFactory.Build(element).SolidFill, colorScheme))
        End Function

        Private Function GetColorsFromRuns(tree As ShapeTree, colorScheme As Dictionary(Of String, Color)) As IEnumerable(Of Color)
            Return tree.Descendants(Of Drawing.Run)().
                Select(Function(run) GetColorFromSolidFill(SolidFillOpenXmlElementWrapperFactory.Build(run).SolidFill, colorScheme))
        End Function

        Private Function ExtractOutlines(tree As ShapeTree, colorScheme As Dictionary(Of String, Color)) As IEnumerable(Of Color)
            ' Outlines are read from shapes and connection shapes only; group shapes are not
            ' included here.
            Return tree.GetGenericDescendants(Of Shape)().Concat(tree.GetGenericDescendants(Of ConnectionShape)()).
                Select(Function(element) GetColorFromSolidFill(SolidFillFromOutlineOpenXmlElementWrapperFactory.Build(element).Outline, colorScheme))
        End Function

        ''' <summary>
        ''' Opens the stream read-only. When the theme has no custom color list, the
        ''' null-conditional skips the Cast and passes Nothing to ToSaferList.
        ''' </summary>
        Private Shared Function GetCustomColorsFromMemoryStream(xmlStream As MemoryStream) As List(Of Drawing.CustomColor)
            Using presentationDoc = PresentationDocument.Open(xmlStream, False)
                Dim customColorList = GetCustomColorList(presentationDoc)
                Dim customColors = customColorList?.Cast(Of Drawing.CustomColor)()
                Return customColors.ToSaferList()
            End Using
        End Function

        Private Shared Function GetCustomColorList(presentationDoc As PresentationDocument) As Drawing.CustomColorList
            ' Assumes the presentation part, theme part and theme all exist; if one is missing,
            ' this throws, and GetPresentationColorsAsync catches it.
            Return presentationDoc.PresentationPart.ThemePart.Theme.CustomColorList
        End Function

        ''' <summary>
        ''' If a fill has both a hex color and a scheme color, the scheme color wins because it is
        ''' assigned second. A scheme name absent from the dictionary throws KeyNotFoundException.
        ''' Luminance children are read only from the scheme color, so a hex color passes through
        ''' with factor 1 and offset 0.
        ''' </summary>
        Private Shared Function GetColorFromSolidFill(solidFill As Drawing.SolidFill, colorScheme As Dictionary(Of String, Color)) As Color
            If solidFill Is Nothing Then Return Nothing
            Dim presentationColor As Color
            Dim hexColor = solidFill.RgbColorModelHex
            If hexColor IsNot Nothing Then
                presentationColor = hexColor.GetColor()
            End If

            Dim schemeColor = solidFill.SchemeColor
            If schemeColor IsNot Nothing Then
                presentationColor = colorScheme(schemeColor.Val)
            End If

            Dim lumMod As Drawing.LuminanceModulation = schemeColor?.GetFirstChild(Of Drawing.LuminanceModulation)()
            Dim lumOff As Drawing.LuminanceOffset = schemeColor?.GetFirstChild(Of Drawing.LuminanceOffset)()
            If Not presentationColor = Nothing Then
                presentationColor = GetColorWithNewLuminance(presentationColor, lumMod, lumOff)
            End If

            Return presentationColor
        End Function

        ''' <summary>
        ''' Values are in thousandths of a percent, and VB's / is floating division, so 75000 gives
        ''' 0.75. With lumMod 75000, lumOff 25000 and a base lightness of 0.4, the new lightness is
        ''' 0.4*0.75+0.25 = 0.55. Hue and saturation are kept.
        ''' </summary>
        Private Shared Function GetColorWithNewLuminance(baseColor As Color, lumMod As Drawing.LuminanceModulation, lumOff As Drawing.LuminanceOffset) As Color
            Dim hslColor As ColorHSL = ColorConverter.RgbToHsl(baseColor)
            Dim addOffset As Double = If(lumOff?.Val?.Value / 100000, 0.0)
            Dim multiplyLum As Double = If(lumMod?.Val?.Value / 100000, 1.0)
            Dim newLum = hslColor.L * multiplyLum + addOffset
            Return ColorConverter.HslToRgb(New ColorHSL(hslColor.H, hslColor.S, newLum))
        End Function

        ''' <summary>
        ''' Resolves the four aliases through whichever theme colors the master's map points at; for
        ''' example, if the map sets bg1 to lt1, then bg1 gets colorScheme("lt1"). A mapped name
        ''' missing from the scheme throws.
        ''' </summary>
        Private Shared Function GetColorMapSchemeColors(map As ColorMap, colorScheme As Dictionary(Of String, Color)) As Dictionary(Of String, Color)
            Dim schemeColors As New Dictionary(Of String, Color)
            schemeColors.Add("bg1", colorScheme(map.Background1.InnerText))
            schemeColors.Add("bg2", colorScheme(map.Background2.InnerText))
            schemeColors.Add("tx1", colorScheme(map.Text1.InnerText))
            schemeColors.Add("tx2", colorScheme(map.Text2.InnerText))

            Return schemeColors
        End Function

        Private Async Function GetMemoryStreamAsync() As Task(Of MemoryStream)
            ' Exports every slide; each call creates a new stream, so collecting all colors
            ' exports the slides twice.
            Return Await _openXmlRetriever.GetOpenXml(_presentation.Slides.Range())
        End Function

        ''' <summary>
        ''' Any failure, including scheme lookups or missing theme parts, is swallowed and turned
        ''' into four empty lists.
        ''' </summary>
        Public Async Function GetPresentationColorsAsync() As Task(Of PresentationColors) Implements IPresentationColorsProvider.GetPresentationColorsAsync
            Try
                Return Await GetPresentationColorsFromPresentationAsync()
            Catch
                Return New PresentationColors(New List(Of Color), New List(Of Color), New List(Of Color), New List(Of Color))
            End Try
        End Function

        Private Async Function GetPresentationColorsFromPresentationAsync() As Task(Of PresentationColors)
            Dim fontColors = New List(Of Color)
            Dim outlineColors = New List(Of Color)
            Dim fillsColors = New List(Of Color)
            Await IterateOverShapeTreesInTheDocumentAsync(
                Sub(tree, colorScheme)
                    AddColorsToTheLists(tree, colorScheme, fontColors, outlineColors, fillsColors)
                End Sub)
            ' Custom colors are returned as read, without the default-color filtering or
            ' deduplication applied to the other three lists.
            Dim customColors As List(Of Color) = Await GetCustomColorsAsync()
            Return New PresentationColors(GetDistinctColors(fontColors), GetDistinctColors(fillsColors), GetDistinctColors(outlineColors), customColors)
        End Function

        Public Async Function GetCustomColorsAsync() As Task(Of List(Of Color))
            Dim xmlStream = Await GetMemoryStreamAsync()
            Dim customColors = GetCustomColorsFromMemoryStream(xmlStream)
            ' The theme stores bare hex digits, so "#" is prefixed to match the HTML-style format
            ' the converter parses.
            Return customColors.Select(Function(c) ColorConverter.HtmlHexaToColor("#" & c.RgbColorModelHex.Val.ToString())) _
                .ToList()
        End Function

        Private Async Function IterateOverShapeTreesInTheDocumentAsync(act As Action(Of ShapeTree, Dictionary(Of String, Color))) As Task
            Dim xmlStream = Await GetMemoryStreamAsync()
            Using presentationDoc = PresentationDocument.Open(xmlStream, False)
                Dim docPart = presentationDoc.PresentationPart
                Dim slideIdList = docPart.SlideParts.ToList()
                For Each slideId As SlidePart In slideIdList
                    ' A master is associated to each layout. The slide accesses the master through its layout.
                    Dim colorScheme = presentationDoc.GetColorScheme()
                    Dim masterColorMap As ColorMap = slideId.SlideLayoutPart.SlideMasterPart.SlideMaster.ColorMap
                    Dim colorMapColors = GetColorMapSchemeColors(masterColorMap, colorScheme)
                    ' Dictionary.Add throws if a key such as bg1 is already present, so the
                    ' aliases are added to a scheme dictionary obtained anew in this iteration.
                    colorMapColors.ForEach(Sub(kvp) colorScheme.Add(kvp.Key, kvp.Value))
                    Dim slideTree = slideId.Slide.CommonSlideData.ShapeTree
                    ' The callback runs while the document is still open, and AddRange consumes
                    ' the lazy queries from ExtractFills and the other extractors before the Using
                    ' block disposes the document.
                    act.Invoke(slideTree, colorScheme)
                Next
            End Using
        End Function

    End Class
End Namespace
