' Walks a fixed list of shapes and replaces placeholder text in them through a TextPartFinder.
' Group items and table cells are handled before individual text shapes are reached. Text carrying
' a markdown option is rewritten whole and then paragraph- and font-formatted; other text is
' replaced run by run so each run keeps its own font. After replacement, if the shape's text
' changed and contains a match for the missing-data pattern, that span is highlighted.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions
Imports PowerPointObject = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.DynamicParts.TextParts
    ''' <summary>
    ''' In an ordered previously defined list of shapes, replaces the text with values found in the same list and formats the texts.
    ''' </summary>
    Public Class ShapesTextReplacer
        Private ReadOnly _shapes As List(Of PowerPointObject.Shape)
        Private ReadOnly _textPartFinder As TextPartFinder
        ''' <summary>
        ''' Stays Nothing when the localized missing-data message is empty, which turns highlighting
        ''' off in HighlightTextIfReplaceFailed.
        ''' </summary>
        Private ReadOnly _missingApiDataRegex As Regex

        Public Sub New(shapes As List(Of PowerPointObject.Shape), textPartFinder As TextPartFinder)
            _shapes = shapes
            _textPartFinder = textPartFinder
            Dim missingDataMessage As String = LorviLin.Common.Language.Messages.TemplateWizard.MissingDataInAPI
            ' The {0} placeholder becomes .*, so any inserted value matches, and the rest of the
            ' message is used as a pattern as it stands; e.g. "No data for {0}" becomes "No data
            ' for .*".
            _missingApiDataRegex = If(Not String.IsNullOrEmpty(missingDataMessage), New Regex(missingDataMessage.Replace("{0}", ".*"), RegexOptions.Compiled), Nothing)
        End Sub

        ''' <summary>
        ''' Processes shapes in list order; subclasses may override to change what is visited.
        ''' </summary>
        Public Overridable Sub Update()
            For Each shape As PowerPointObject.Shape In _shapes
                UpdateShape(shape)
            Next
        End Sub

        ''' <summary>
        ''' Group is checked before table, and anything else is treated as a text shape; nested
        ''' groups recurse through UpdateShapeFromGroup back into this method.
        ''' </summary>
        Protected Sub UpdateShape(shape As PowerPointObject.Shape)
            If shape.IsGroupShape() Then
                For Each shapeFromGroup As PowerPointObject.Shape In shape.GroupItems.ToList()
                    UpdateShapeFromGroup(shapeFromGroup, shape)
                Next
            ElseIf shape.IsTable() Then
                UpdateTable(shape.Table)
            Else
                UpdateTextInShape(shape)
            End If
        End Sub

        ''' <summary>
        ''' The parent is unused here and is passed so overrides can act on the enclosing group.
        ''' </summary>
        Protected Overridable Sub UpdateShapeFromGroup(shape As PowerPointObject.Shape, parent As PowerPointObject.Shape)
            UpdateShape(shape)
        End Sub

        Private Sub UpdateTable(table As PowerPointObject.Table)
            For Each row As PowerPointObject.Row In table.Rows
                For Each cell As PowerPointObject.Cell In row.Cells
                    Dim shape As PowerPointObject.Shape = cell.Shape
                    UpdateShapeFromTable(shape)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Table cells go straight to text handling instead of back through UpdateShape.
        ''' </summary>
        Protected Overridable Sub UpdateShapeFromTable(shape As PowerPointObject.Shape)
            UpdateTextInShape(shape)
        End Sub

        Protected Overridable Sub UpdateTextInShape(shape As PowerPointObject.Shape)
            Dim textRange As PowerPointObject.TextRange = shape.GetNonEmptyTextRangeOrNothing()
            ' Shapes without text are skipped entirely, including the highlight check.
            If textRange Is Nothing OrElse String.IsNullOrEmpty(textRange.Text) Then
                Return
            End If

            Dim oldText As String = textRange.Text
            ' The markdown decision is made once per shape, on the text before any replacement.
            Dim textWithMarkdownOption As Boolean = TextPartFinder.ContainsTextPartWithMarkdownOption(oldText)

            If textWithMarkdownOption Then
                UpdateAndFormatText(shape)
            Else
                UpdateTextInAllRuns(textRange)
            End If

            ' Compares against the pre-replacement text, so a shape whose text did not change is
            ' never highlighted.
            HighlightTextIfReplaceFailed(shape, oldText)
        End Sub

        Protected Sub UpdateAndFormatText(shape As PowerPointObject.Shape)
            ' Returns early when nothing was replaced, so paragraphs and fonts are left untouched.
            Dim oldText As String = shape.GetNonEmptyTextRangeOrNothing().Text
            Dim newText As String = Replace(oldText, False)
            If newText = oldText Then
                Return
            End If

            ' Paragraphs are rebuilt first because TextFontFormatter.Format then reads the new
            ' text to turn markdown markers into font formatting.
            ParagraphFormatter.SetTextAndFormatParagraphs(shape, newText, False)
            TextFontFormatter.Format(shape)
        End Sub

        Private Sub UpdateTextInAllRuns(textRange As PowerPointObject.TextRange)
            ' Each run is replaced on its own text, keeping that run's formatting.
            For Each run As PowerPointObject.TextRange In textRange.RunList()
                UpdateTextInRun(run)
            Next
        End Sub

        Private Sub UpdateTextInRun(run As PowerPointObject.TextRange)
            Dim oldText As String = run.Text
            Dim newText As String = Replace(oldText, False)
            If oldText = newText Then
                Return
            End If
            ' A run can end with the paragraph's carriage return; dropping it before assignment
            ' keeps the written text from carrying a trailing vbCr, e.g. "Total" + vbCr becomes
            ' "Total".
            newText = RemoveTrailingLineReturn(newText)
            run.Text = newText
        End Sub

        Protected Function Replace(oldText As String, removeTrailingText As Boolean) As String
            Return _textPartFinder.Replace(oldText, removeTrailingText)
        End Function

        ''' <summary>
        ''' Removes at most one trailing vbCr.
        ''' </summary>
        Private Shared Function RemoveTrailingLineReturn(text As String) As String
            Dim result = text
            If result.EndsWith(vbCr) Then
                result = result.Substring(0, result.Length - 1)
            End If
            Return result
        End Function

        Private Sub HighlightTextIfReplaceFailed(shape As PowerPointObject.Shape, oldText As String)
            If Me._missingApiDataRegex Is Nothing OrElse shape.Text() = oldText Then
                Return
            End If

            Dim match As Match = _missingApiDataRegex.Match(shape.Text())
            If match.Success Then
                ' Only the first match in the shape's text is highlighted.
                shape.HighlightText(match.Value)
            End If
        End Sub
    End Class
End Namespace
