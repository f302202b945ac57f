Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.Paragraph.ParagraphStyles
Imports LorviLin.Engine.PowerPoint.SelectionBackUp
Imports LorviLin.Engine.PowerPoint.SelectionWrapping

Namespace PowerPoint.Paragraph
    ''' <summary>
    ''' Applies paragraph styles to what is selected: every paragraph of the selected slides, of
    ''' the selected shapes (inside groups and table cells too) or touched by the selected text.
    ''' The subclass chooses the style of each paragraph; the applier writes it; the compatibility
    ''' says which shapes and paragraphs take part. The selection is put back afterwards.
    ''' </summary>
    Friend MustInherit Class ParagraphInserterBase

        Private ReadOnly _paragraphStyleApplier As IParagraphStyleApplier
        Private ReadOnly _paragraphCompatibility As IParagraphCompatibility

        Protected Sub New(paragraphStyleApplier As IParagraphStyleApplier, paragraphCompatibility As IParagraphCompatibility)
            _paragraphStyleApplier = paragraphStyleApplier
            _paragraphCompatibility = paragraphCompatibility
        End Sub

        ''' <summary>False when there is no style to apply; nothing is done then.</summary>
        Protected MustOverride ReadOnly Property IsApplicable As Boolean

        ''' <summary>The style the paragraph takes, or Nothing to leave it.</summary>
        Protected MustOverride Function GetStyleToApply(target As TextRange) As ParagraphStyle

        Public Shared Function GetSelection() As Selection
            Return Engine.PowerPoint.Application.ActiveWindow.Selection
        End Function

        Public Sub ApplyWithBackup(selectionRanges As ISelectionRangesWrapper)
            If Not IsApplicable Then Return
            Call New CurrentSelectionBackUp().PerformWithBackUp(Sub() Apply(selectionRanges))
        End Sub

        Private Sub Apply(selectionRanges As ISelectionRangesWrapper)
            Select Case selectionRanges.Type
                Case SelectionRangesType.SlideRange
                    ApplyToSlideRange(selectionRanges.SlideRange)
                Case SelectionRangesType.Text
                    ApplyToParagraphsOf(selectionRanges.TextRange)
                Case Else
                    For Each shape As Shape In selectionRanges.ShapeRange
                        ApplyToShape(shape)
                    Next
            End Select
        End Sub

        Protected Overridable Sub ApplyToSlideRange(slideRange As SlideRange)
            For Each slide As Slide In slideRange
                ApplyToSlide(slide)
            Next
        End Sub

        Protected Overridable Sub ApplyToSlide(slide As Slide)
            For Each shape As Shape In slide.Shapes
                ApplyToShape(shape)
            Next
        End Sub

        Private Sub ApplyToShape(shape As Shape)
            If shape.Type = MsoShapeType.msoGroup Then
                For Each member As Shape In shape.GroupItems
                    ApplyToShape(member)
                Next
                Return
            End If
            If shape.HasTable = MsoTriState.msoTrue Then
                For row = 1 To shape.Table.Rows.Count
                    For column = 1 To shape.Table.Columns.Count
                        ApplyToShape(shape.Table.Cell(row, column).Shape)
                    Next
                Next
                Return
            End If
            If shape.HasTextFrame <> MsoTriState.msoTrue OrElse Not _paragraphCompatibility.CheckShapeCompatible(shape) Then Return
            ApplyToParagraphsOf(shape.TextFrame.TextRange)
        End Sub

        Private Sub ApplyToParagraphsOf(text As TextRange)
            If text Is Nothing Then Return
            Dim index = 1
            Dim paragraph = text.Paragraphs(index, 1)
            While paragraph.Length > 0
                If _paragraphCompatibility.CheckTextRangeCompatible(paragraph) Then ApplyParagraphStyle(paragraph)
                index += 1
                paragraph = text.Paragraphs(index, 1)
            End While
        End Sub

        ''' <summary>False when the paragraph has no style to take.</summary>
        Protected Overridable Function ApplyParagraphStyle(target As TextRange) As Boolean
            Dim style = GetStyleToApply(target)
            If style Is Nothing Then Return False
            _paragraphStyleApplier.ApplyTo(target, style)
            Return True
        End Function
    End Class
End Namespace
