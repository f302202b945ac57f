' Wraps a PowerPoint Selection and exposes its shape, text, slide, child-shape and hyperlink
' ranges, returning Nothing when the selection does not hold that kind of range. No result is
' cached: every property reads the live selection again each time it is accessed. Type
' classification tests slides, then text, then shape ranges made up only of tables, and otherwise
' falls back to ShapeRange. TextRange builds on HasShapeRange, so a text range is only offered
' when a single shape is involved.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SelectionWrapping
    Friend Class SelectionRangesWrapper

        Implements ISelectionRangesWrapper

        Public ReadOnly Property Selection As Selection Implements ISelectionRangesWrapper.Selection

        Public ReadOnly Property Type As SelectionRangesType Implements ISelectionRangesWrapper.Type
            Get
                Return DetermineSelectionRangesType()
            End Get
        End Property

        Public ReadOnly Property ShapeRange As ShapeRange Implements ISelectionRangesWrapper.ShapeRange
            Get
                Return If(HasShapeRange(), Selection.ShapeRange, Nothing)
            End Get
        End Property

        Public ReadOnly Property TextRange As TextRange Implements ISelectionRangesWrapper.TextRange
            Get
                Return If(HasTextRange(), Selection.TextRange, Nothing)
            End Get
        End Property

        Public ReadOnly Property SlideRange As SlideRange Implements ISelectionRangesWrapper.SlideRange
            Get
                Return DetermineSelectedSlides()
            End Get
        End Property

        Public ReadOnly Property HyperLinks As List(Of PptHyperlinkWrapper) Implements ISelectionRangesWrapper.HyperLinks
            Get
                Return DetermineSelectedHyperlinks()
            End Get
        End Property

        Public ReadOnly Property ChildShapeRange As ShapeRange Implements ISelectionRangesWrapper.ChildShapeRange
            Get
                Return If(Selection.HasChildShapeRange, Selection.ChildShapeRange, Nothing)
            End Get
        End Property

        Public Sub New(selection As Selection)
            _Selection = selection
        End Sub

        Public Sub New(application As Application)
            _Selection = application.TryGetSelection()
        End Sub

        ''' <summary>
        ''' The order matters because a text selection also carries its containing shape. Testing
        ''' text before tables means a caret inside a table cell is classified as Text, not Table.
        ''' </summary>
        Private Function DetermineSelectionRangesType() As SelectionRangesType
            If IsSelectionSlides Then Return SelectionRangesType.SlideRange
            If IsSelectionText Then Return SelectionRangesType.Text
            If IsSelectionTablesOnly Then Return SelectionRangesType.Table
            Return SelectionRangesType.ShapeRange
        End Function

        Private Function IsSelectionSlides() As Boolean
            Return Selection.Type = PpSelectionType.ppSelectionSlides
        End Function

        ''' <summary>
        ''' This ignores Selection.Type and goes through the application, so it can return slides
        ''' even when shapes or text are selected.
        ''' </summary>
        Private Function DetermineSelectedSlides() As SlideRange
            Return ToolsPpt.GetActiveSlidesOrNothing(Selection.Application)
        End Function

        Private Function DetermineSelectedHyperlinks() As List(Of PptHyperlinkWrapper)
            Dim hyperlinks As List(Of PptHyperlinkWrapper) = PptHyperlinkWrapper.GetSelectedHyperlinks(Selection).ToList()
            ' An empty result becomes Nothing, so callers only need to test for Nothing.
            If hyperlinks Is Nothing OrElse hyperlinks.Count = 0 Then Return Nothing
            Return hyperlinks
        End Function

        Private Function IsSelectionTablesOnly() As Boolean
            ' ShapeRange is Nothing for slide selections and when no shapes are selected, and
            ' neither case counts as a table selection.
            If ShapeRange Is Nothing Then
                Return False
            Else
                Return ShapeRange _
                    .ToList() _
                    .All(Function(s) s.IsTable)
            End If
        End Function

        Public Function HasGroupShape() As Boolean Implements ISelectionRangesWrapper.HasGroupShape
            If ShapeRange Is Nothing Then Return False
            ' The check covers only the top-level selected shapes, not child shapes inside a
            ' group.
            For Each Shape As Shape In ShapeRange
                If Shape.IsGroupShape Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Reading Selection.TextRange throws a COM exception when the selection exposes no text.
        ''' The value is read only to probe for that and is then discarded.
        ''' </summary>
        Private Function IsTextRangeAccessible() As Boolean
            Try
                Dim text = Selection.TextRange
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Text selections count as well, because text being edited still belongs to a selected
        ''' shape.
        ''' </summary>
        Public Function HasShapeRange() As Boolean Implements ISelectionRangesWrapper.HasShapeRange
            Return (IsSelectionText() OrElse IsSelectionShapes()) AndAlso
                   Selection.HasShapeRange()
        End Function

        Private Function HasTextRange() As Boolean
            If Not HasShapeRange() Then Return False
            ' Text is offered only for exactly one shape. For example, two selected text boxes
            ' give Count 2, so TextRange returns Nothing.
            If ShapeRange.Count <> 1 Then Return False
            Return IsTextRangeAccessible()
        End Function

        Private Function IsSelectionText() As Boolean
            Return Selection.Type = PpSelectionType.ppSelectionText
        End Function

        Public Function IsSelectionNonEmptyText() As Boolean Implements ISelectionRangesWrapper.IsSelectionNonEmptyText
            ' A text selection that is only a caret has Text.Length 0 and returns False.
            If TextRange Is Nothing Then Return False
            Return IsSelectionText() AndAlso TextRange.Text.Length > 0
        End Function

        Public Function IsSelectionShapeRange() As Boolean Implements ISelectionRangesWrapper.IsSelectionShapeRange
            ' Unlike HasShapeRange, this excludes text selections, so it is True only when whole
            ' shapes are selected.
            If Not IsSelectionShapes() Then Return False
            Return Selection.HasShapeRange()
        End Function

        Private Function IsSelectionShapes() As Boolean
            Return Selection.Type = PpSelectionType.ppSelectionShapes
        End Function

    End Class
End Namespace
