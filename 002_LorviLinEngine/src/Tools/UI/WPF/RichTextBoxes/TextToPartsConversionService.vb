' Converts between a source string and the editable inline parts shown in a rich text box. ToParts
' splits the text at matches of the scripting variable regex into alternating runs and tags. It
' wraps each part in an EditableInlineUIContainer and marks the run holding the cursor for initial
' focus. FromParts joins the serialized content of the parts back into one string, which drops
' deleted tags.
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.Scripting
Imports LorviLin.Engine.Tools.UI.WPF.RichTextBoxes.Inlines

Namespace Tools.UI.WPF.RichTextBoxes

    Friend Class TextToPartsConversionService
        Implements ITextToPartsConversionService

        Public Function FromParts(blocks As IEnumerable(Of EditableInlineUIContainer)) As String Implements ITextToPartsConversionService.FromParts
            Dim parts = blocks.Select(Function(c) c.SerializedContent)
            Return String.Join("", parts)
        End Function

        Public Function ToParts(sourceText As String, cursorPosition As Integer) As IEnumerable(Of EditableInlineUIContainer) Implements ITextToPartsConversionService.ToParts
            Dim matches = ScriptingTool.TextVariableRegex.Matches(sourceText)
            Dim inlineViewModels As New List(Of IInlineViewModel)
            ' Index just after the previous match, where the next run begins.
            Dim current = 0
            For Each tagMatch As Match In matches
                ' The run before each tag may be empty, for example when the text starts with a
                ' tag. A match at index 4 with length 3, with current at 0, gives a run covering 0
                ' to 4, and current becomes 7.
                Dim run = New RunViewModel(current, sourceText.Substring(current, tagMatch.Index - current))
                inlineViewModels.Add(run)
                Dim tag = New TextTagViewModel(tagMatch.Index, tagMatch.Value)
                inlineViewModels.Add(tag)
                current = tagMatch.Index + tagMatch.Length
            Next
            ' The trailing run covers the rest of the text and is empty when the text ends with a
            ' tag. Empty source text yields a single empty run.
            inlineViewModels.Add(New RunViewModel(current, sourceText.Substring(current)))
            ' Only runs can take focus. If the cursor lies in no run, no part is focused. The
            ' Select that follows is deferred, so each enumeration of the result builds new
            ' containers.
            Dim selectedRun = inlineViewModels.OfType(Of RunViewModel).FirstOrDefault(Function(runViewModel) CursorIsInInline(runViewModel, cursorPosition))
            Return inlineViewModels.Select(Function(inlineViewModel) CreatePartContainer(inlineViewModel, cursorPosition, ReferenceEquals(selectedRun, inlineViewModel)))
        End Function

        Private Shared Function CreatePartContainer(inlineViewModel As IInlineViewModel, cursorPosition As Integer, initiallyFocused As Boolean) As EditableInlineUIContainer
            Dim textBlock = New ContentPresenter With {.Content = inlineViewModel}
            ' The caret is relative to the part and can be out of range for parts that are not
            ' focused, but the container applies it only when the part is initially focused.
            Return New EditableInlineUIContainer(textBlock, inlineViewModel, cursorPosition - inlineViewModel.Start, initiallyFocused) With {.BaselineAlignment = BaselineAlignment.Center}
        End Function

        Private Shared Function CursorIsInInline(inlineViewModel As IInlineViewModel, cursorPosition As Integer) As Boolean
            ' Both ends are inclusive: a run starting at 0 with length 4 matches cursors 0 through
            ' 4. On a shared boundary, the earlier run wins.
            Return inlineViewModel.Start <= cursorPosition AndAlso Not inlineViewModel.End < cursorPosition
        End Function

    End Class

End Namespace
