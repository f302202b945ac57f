' Re-styles text on slides in two passes. First it walks every shape, including shapes nested in
' groups and table cells but not TOC shapes. It records non-empty title text, plus each paragraph
' with the style picked for its bullet level. Then it applies what it recorded. Bulleted
' paragraphs get their style from the injected delegate, based on the paragraph's rank among its
' shape's distinct indent levels, the slide's layout and the first slide's master. The default
' applier handles paragraphs left without a style. The title applier handles title placeholders.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.Paragraph
Imports LorviLin.Engine.PowerPoint.ReferencePicker
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions

Imports POWERPOINT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.MigrationOperations
Public Class ParagraphStylesConversion
    Implements IMigrationOperation

    ''' <summary>
    ''' Maps a zero-based bullet rank within one shape, plus layout and master, to a paragraph
    ''' style. The result goes to the main applier only when it is not Nothing.
    ''' </summary>
    Public Delegate Function GetAppropriateStyleForBulletLevel(bulletLevel As Integer, layout As MsPOWERPOINT.CustomLayout, master As MsPOWERPOINT.Master) As ParagraphStyles.ParagraphStyle

    Private ReadOnly _paragraphStyleApplier As IParagraphStyleApplier
    Private ReadOnly _getAppropriateStyleForBulletLevel As GetAppropriateStyleForBulletLevel
    Private ReadOnly _defaultParagraphStyleApplier As IParagraphStyleApplier
    Private ReadOnly _titlePlaceholderStyleApplier As IParagraphStyleApplier

    ''' <summary>
    ''' Filled by the ComputeMatchings methods and then read by ExecuteAsync. It is created once per
    ''' instance.
    ''' </summary>
    Private ReadOnly _matchings As New Matchings

    Public ReadOnly Property OperationName As String = Language.Messages.PowerPoint.SlideConverter.SlideConverterWaitWindow.ConvertingBulletStyles Implements IMigrationOperation.OperationName

    Public Sub New(paragraphStyleApplier As IParagraphStyleApplier,
                   defaultParagraphStyleApplier As IParagraphStyleApplier,
                   titlePlaceholderStyleApplier As IParagraphStyleApplier,
                   getAppropriateStyleForBulletLevel As GetAppropriateStyleForBulletLevel)
        _paragraphStyleApplier = paragraphStyleApplier
        _getAppropriateStyleForBulletLevel = getAppropriateStyleForBulletLevel
        _defaultParagraphStyleApplier = defaultParagraphStyleApplier
        _titlePlaceholderStyleApplier = titlePlaceholderStyleApplier
    End Sub

    Public Function ExecuteAsync(slideRange As MsPOWERPOINT.SlideRange) As Task(Of MsPOWERPOINT.SlideRange) Implements IMigrationOperation.ExecuteAsync
        ' SlideRange indexing is one-based. The first slide's master is used for every slide in
        ' the range.
        Dim master = slideRange(1).Master
        ' All matchings are gathered before any style is applied. This way every indent ranking is
        ' read from the text as it stood before this operation changed it.
        ComputeMatchingsFromSlides(slideRange, master)

        For Each matching In _matchings.Paragraphs
            ' A Nothing style means the paragraph had no bullets or the delegate returned Nothing.
            ' Either way the default applier handles it.
            If matching.Style IsNot Nothing Then
                _paragraphStyleApplier.ApplyTo(matching.Paragraph, matching.Style)
            Else
                _defaultParagraphStyleApplier.ApplyTo(matching.Paragraph, Nothing)
            End If
        Next

        ' Title text ranges are styled after all body paragraphs, each with a Nothing style.
        For Each titlePlaceholder In _matchings.TitlePlaceholders
            _titlePlaceholderStyleApplier.ApplyTo(titlePlaceholder, Nothing)
        Next

        Return Task.FromResult(slideRange)
    End Function

    Private Sub ComputeMatchingsFromSlides(slideRange As MsPOWERPOINT.SlideRange, master As MsPOWERPOINT.Master)
        slideRange.ToList().ForEach(Sub(slide) ComputeMatchings(slide, master))
    End Sub

    Private Sub ComputeMatchings(slide As MsPOWERPOINT.Slide, master As MsPOWERPOINT.Master)
        ' Each slide's own current layout is passed down, while the master is the one shared from
        ' the caller.
        Dim newLayout = slide.CustomLayout
        slide.ShapeList() _
             .Where(Function(s) Not ShapeDAL.IsTocShape(s)) _
             .ForEach(Sub(shape) ComputeMatchingsFromAmbiguousShape(shape, newLayout, master))
    End Sub

    Private Sub ComputeMatchingsFromAmbiguousShape(shape As MsPOWERPOINT.Shape, layout As MsPOWERPOINT.CustomLayout,
                                                   master As MsPOWERPOINT.Master)
        ' Groups recurse, so nested groups at any depth are reached. Tables are split into their
        ' cells.
        If shape.IsGroupShape() Then
            ComputeMatchingsFromGroup(shape.GroupItems, layout, master)
        ElseIf shape.IsTable() Then
            ComputeMatchingsFromTable(shape.Table, layout, master)
        Else
            ComputeMatchingsFromShape(shape, layout, master)
        End If
    End Sub

    Private Sub ComputeMatchingsFromGroup(groupShapes As MsPOWERPOINT.GroupShapes, layout As MsPOWERPOINT.CustomLayout,
                                          master As MsPOWERPOINT.Master)
        groupShapes.ToList().ForEach(Sub(subshape) ComputeMatchingsFromAmbiguousShape(subshape, layout, master))
    End Sub

    Private Sub ComputeMatchingsFromTable(table As MsPOWERPOINT.Table, layout As MsPOWERPOINT.CustomLayout,
                                          master As MsPOWERPOINT.Master)
        ' Each cell's shape goes straight to ComputeMatchingsFromShape, so cells get the same
        ' title and bullet handling as plain shapes.
        table.GetCells().ForEach(Sub(cell) ComputeMatchingsFromShape(cell.Shape, layout, master))
    End Sub

    Private Sub ComputeMatchingsFromShape(shape As MsPOWERPOINT.Shape, layout As MsPOWERPOINT.CustomLayout,
                                          master As MsPOWERPOINT.Master)
        ' A title placeholder is recorded as one text range and is never split into paragraphs or
        ' matched to a bullet style. Empty ones are skipped.
        If shape.IsTitlePlaceholder Then
            Dim textRange = shape.GetNonEmptyTextRangeOrNothing()
            If textRange Is Nothing Then Return
            _matchings.TitlePlaceholders.Add(textRange)
            Return
        End If

        Dim textRange2 = shape.GetNonEmptyTextRangeOrNothing()
        If textRange2 Is Nothing Then Return

        Dim listOfParagraphs As List(Of MsPOWERPOINT.TextRange) = textRange2.ParagraphList()
        ' Ranks use every paragraph's indent level, bulleted or not. Example: levels 1, 3, 3, 5
        ' give the list {1, 3, 5}, so a bulleted paragraph at level 3 gets bulletLevel 1 and one
        ' at level 5 gets 2.
        Dim listOfSlideIndentLevel = listOfParagraphs.Select(Function(p) p.IndentLevel) _
                                                     .DistinctBy(Function(i) i) _
                                                     .OrderBy(Function(i) i).ToList()

        For Each paragraph As MsPOWERPOINT.TextRange In listOfParagraphs
            Dim style As ParagraphStyles.ParagraphStyle = Nothing
            If paragraph.HasBullets() Then
                ' The index is never -1, because the paragraph's own level is in the list it was
                ' built from.
                Dim bulletLevel = listOfSlideIndentLevel.FindIndex(Function(slideIndentLevel) _
                                        slideIndentLevel = paragraph.IndentLevel)
                style = _getAppropriateStyleForBulletLevel(bulletLevel, layout, master)
            End If

            _matchings.Paragraphs.Add(New Matching(paragraph, style))
        Next
    End Sub

    ''' <summary>
    ''' Pairs one paragraph with the style chosen for it. Nothing sends the paragraph to the default
    ''' applier.
    ''' </summary>
    Private Class Matching

        Public ReadOnly Paragraph As MsPOWERPOINT.TextRange
        Public ReadOnly Style As ParagraphStyles.ParagraphStyle

        Public Sub New(paragraph As MsPOWERPOINT.TextRange, style As ParagraphStyles.ParagraphStyle)
            Me.Paragraph = paragraph
            Me.Style = style
        End Sub

    End Class

    ''' <summary>
    ''' Title placeholders and body paragraphs are kept in separate lists because each goes to a
    ''' different applier.
    ''' </summary>
    Private Class Matchings
        Public Property TitlePlaceholders As New List(Of MsPOWERPOINT.TextRange)
        Public Property Paragraphs As New List(Of Matching)
    End Class
End Class
End Namespace
