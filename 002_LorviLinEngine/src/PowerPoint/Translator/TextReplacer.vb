Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Translator
    ''' <summary>
    ''' Replaces the text of shapes by its translation, run by run, so each run keeps its font.
    ''' All the runs are translated in one request.
    ''' </summary>
    Public Class TextReplacer
        Implements ITextReplacer

        Private ReadOnly _translator As ITextTranslator

        Public Sub New(translator As ITextTranslator)
            _translator = translator
        End Sub

        ''' <summary>
        ''' Shapes without text are skipped, and so are runs of blank text. The spaces and breaks
        ''' around a run's text stay where they are.
        ''' </summary>
        Public Async Function AsyncReplaceIn(selectedShapesOrSlides As IList(Of Shape)) As Task Implements ITextReplacer.AsyncReplaceIn
            Dim runs As List(Of TextRange) = selectedShapesOrSlides _
                .Where(Function(shape) shape.HasTextFrame = MsoTriState.msoTrue) _
                .SelectMany(Function(shape) shape.TextFrame.TextRange.ParagraphList()) _
                .SelectMany(Function(paragraph) paragraph.RunList()) _
                .Where(Function(run) Not String.IsNullOrWhiteSpace(run.Text)) _
                .ToList()
            Dim translations = (Await _translator.TranslateAsync(runs.Select(Function(run) run.Text.Trim()))).ToList()

            For index As Integer = 0 To runs.Count - 1
                Dim run As TextRange = runs(index)
                Dim text As String = run.Text
                Dim leading As String = text.Substring(0, text.Length - text.TrimStart().Length)
                Dim trailing As String = text.Substring(text.TrimEnd().Length)
                Dim format = New TextRunFormat(run)
                run.SetRunText(leading & translations(index).Text & trailing)
                format.ApplyTo(run)
            Next
        End Function
    End Class
End Namespace
