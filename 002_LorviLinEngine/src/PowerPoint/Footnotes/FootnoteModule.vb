Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports Newtonsoft.Json

Namespace PowerPoint.Footnotes
    ''' <summary>
    ''' The footnotes of a slide: numbered markers such as "(2)", raised above the line, in the text
    ''' of the slide's shapes, and one footnote shape that lists an entry for each marker, in the
    ''' markers' reading order (shapes from top to bottom, then left to right, then along the text).
    ''' Updating a slide numbers its markers 1, 2, 3... in that order and reorders the entries to
    ''' match; a slide without markers loses its footnote shape.
    ''' </summary>
    Public Module FootnoteModule
        Private Const FootnoteShapeTag As String = "LORVILINFOOTNOTESHAPE"
        Private Const FootnoteShapeModelTag As String = "LORVILINFOOTNOTESHAPEMODEL"
        Private Const DefaultMargin As Single = 36
        Private Const DefaultHeight As Single = 30
        Private Const FootnoteFontSize As Single = 10
        ''' <summary>
        ''' The index a marker has between its insertion and the numbering that follows it.
        ''' </summary>
        Private Const NewMarkerIndex As Integer = 0

        Private ReadOnly Format As New SimpleFootnoteFormat()

        Public Function IsFootnoteShape(shape As Shape) As Boolean
            Return shape.Tags(FootnoteShapeTag) <> String.Empty
        End Function

        ''' <summary>
        ''' Nothing when the slide has no footnote shape.
        ''' </summary>
        Public Function GetFootnoteShape(slide As Slide) As Shape
            Return slide.Shapes.Cast(Of Shape)().FirstOrDefault(AddressOf IsFootnoteShape)
        End Function

        ''' <summary>
        ''' Makes the picked shape the footnote shape of its slide, and its position the one where the
        ''' footnote shapes of the presentation are inserted.
        ''' </summary>
        Public Sub SetFootnotesShape(presentation As Presentation, shape As Shape)
            Dim model As New FootnoteData.FootnoteInfo With {.Data = shape.TextFrame.TextRange.Text, .Left = shape.Left, .Top = shape.Top}
            presentation.Tags.Add(FootnoteShapeModelTag, JsonConvert.SerializeObject(model))
            shape.Tags.Add(FootnoteShapeTag, FootnoteShapeTag)
        End Sub

        ''' <summary>
        ''' An empty footnote shape at the presentation's footnote position, or at the bottom of the
        ''' slide when none was picked.
        ''' </summary>
        Public Function InsertFootnoteShape(slide As Slide) As Shape
            Dim presentation = CType(slide.Parent, Presentation)
            Dim slideWidth = presentation.PageSetup.SlideWidth
            Dim left = DefaultMargin
            Dim top = presentation.PageSetup.SlideHeight - DefaultMargin - DefaultHeight
            Dim model = JsonConvert.DeserializeObject(Of FootnoteData.FootnoteInfo)(presentation.Tags(FootnoteShapeModelTag))
            If model IsNot Nothing Then
                left = model.Left
                top = model.Top
            End If
            Dim shape = slide.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, left, top, Math.Max(slideWidth - left - DefaultMargin, DefaultMargin), DefaultHeight)
            shape.TextFrame.TextRange.Font.Size = FootnoteFontSize
            shape.Tags.Add(FootnoteShapeTag, FootnoteShapeTag)
            Return shape
        End Function

        ''' <summary>
        ''' Puts a new marker after the selected text, numbers the slide's footnotes again and adds the
        ''' new entry to the footnote shape. Fails inside a marker or in a SmartArt.
        ''' </summary>
        Public Function InsertFootnoteOn(selection As Selection, slide As Slide) As FootnoteInsertionResult
            Dim shape = selection.ShapeRange(1)
            If shape.HasSmartArt = MsoTriState.msoTrue Then Return New FootnoteInsertionResult(FootnoteInsertionFailureReason.SmartArtNotSupported)

            Dim selectedText = selection.TextRange
            Dim insertionPoint = selectedText.Start + selectedText.Length
            Dim insideMarker = GetMarkers(shape).Any(Function(existing) insertionPoint > existing.Start AndAlso insertionPoint < existing.Start + existing.Length)
            If insideMarker Then Return New FootnoteInsertionResult(FootnoteInsertionFailureReason.InsideFootnoteSuperscript)

            Dim marker = selectedText.InsertAfter(Format.FormatSuperScript(NewMarkerIndex))
            Format.ApplyFontFormatting(marker)
            Dim update = UpdateFootnotesOn(slide)
            Return New FootnoteInsertionResult(update.IndexUpdates(NewMarkerIndex))
        End Function

        Public Sub UpdateFootnotes(slides As Slides)
            For Each slide As Slide In slides
                UpdateFootnotesOn(slide)
            Next
        End Sub

        ''' <summary>
        ''' Numbers the markers of the slide in reading order and rewrites the footnote shape with
        ''' their entries in that order. IndexUpdates maps each former number to its new one.
        ''' </summary>
        Public Function UpdateFootnotesOn(slide As Slide) As FootnoteUpdateResult
            Dim footnoteShape = GetFootnoteShape(slide)
            Dim entries = If(footnoteShape Is Nothing, New Dictionary(Of Integer, String), ReadEntries(footnoteShape.TextFrame.TextRange.Text))
            Dim indexUpdates As New Dictionary(Of Integer, Integer)
            Dim newEntries As New List(Of String)

            Dim textShapes = slide.Shapes.Cast(Of Shape)().
                Where(Function(shape) Not IsFootnoteShape(shape) AndAlso shape.HasTextFrame = MsoTriState.msoTrue).
                OrderBy(Function(shape) shape.Top).ThenBy(Function(shape) shape.Left).ToList()
            For Each shape In textShapes
                Dim markers = GetMarkers(shape)
                Dim newIndexes As New List(Of Integer)
                For Each marker In markers
                    Dim oldIndex = Format.ParseIndexInSuperscript(marker.Text)
                    Dim newIndex = newEntries.Count + 1
                    If Not indexUpdates.ContainsKey(oldIndex) Then indexUpdates.Add(oldIndex, newIndex)
                    Dim entry As String = Nothing
                    newEntries.Add(If(entries.TryGetValue(oldIndex, entry), entry, String.Empty))
                    newIndexes.Add(newIndex)
                Next
                ' The last marker first, so that a number of another length leaves the earlier
                ' markers where they are.
                For i = markers.Count - 1 To 0 Step -1
                    Dim start = markers(i).Start
                    Dim newText = Format.FormatSuperScript(newIndexes(i))
                    markers(i).Text = newText
                    Format.ApplyFontFormatting(shape.TextFrame.TextRange.Characters(start, newText.Length))
                Next
            Next

            If newEntries.Count = 0 Then
                footnoteShape?.Delete()
            Else
                If footnoteShape Is Nothing Then footnoteShape = InsertFootnoteShape(slide)
                Dim separator = If(FootnoteOptions.GetFootnoteOptions(CType(slide.Parent, Presentation)).Multiline, vbCr, " ")
                footnoteShape.TextFrame.TextRange.Text = String.Join(separator, newEntries.Select(Function(entry, i) $"{Format.FormatShape(i + 1)} {entry}".TrimEnd()))
            End If
            Return New FootnoteUpdateResult(indexUpdates)
        End Function

        ''' <summary>
        ''' The markers of a shape's text: "(n)" with the footnote formatting, in text order.
        ''' </summary>
        Private Function GetMarkers(shape As Shape) As List(Of TextRange)
            Dim text = shape.TextFrame.TextRange
            Return Format.FootnoteInSuperscriptRegex.Matches(text.Text).Cast(Of Match)().
                Select(Function(match) text.Characters(match.Index + 1, match.Length)).
                Where(AddressOf Format.IsFontFormatting).ToList()
        End Function

        ''' <summary>
        ''' The entries of a footnote shape by number: the text between one label and the next.
        ''' </summary>
        Private Function ReadEntries(text As String) As Dictionary(Of Integer, String)
            Dim entries As New Dictionary(Of Integer, String)
            Dim labels = Format.FootnoteInFootnoteShapeRegex.Matches(text).Cast(Of Match)().ToList()
            For i = 0 To labels.Count - 1
                Dim entryStart = labels(i).Index + labels(i).Length
                Dim entryEnd = If(i + 1 < labels.Count, labels(i + 1).Index, text.Length)
                Dim index = Format.ParseIndexInFootnoteShape(labels(i).Value)
                If Not entries.ContainsKey(index) Then entries.Add(index, text.Substring(entryStart, entryEnd - entryStart).Trim())
            Next
            Return entries
        End Function
    End Module
End Namespace
