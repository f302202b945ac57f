Namespace PowerPoint.CrossReferencing.Preview
    ''' <summary>
    ''' The text shown beside a cross-reference in the preview: on the left, the text before the
    ''' selection; on the right, the text after it; each within its paragraph and at most
    ''' MaxContextLength characters long.
    ''' </summary>
    Public Class ContextFromTextProvider
        Public Const MaxContextLength As Integer = 40
        Private Shared ReadOnly ParagraphBreaks As Char() = {ChrW(13), ChrW(11), ChrW(10)}

        Private ReadOnly _text As String
        Private ReadOnly _selectionStartIndex As Integer
        Private ReadOnly _selectionEndIndex As Integer
        Private ReadOnly _contextSide As ContextSide

        Public Sub New(text As String, selectionStartIndex As Integer, selectionEndIndex As Integer, contextSide As ContextSide)
            _text = text
            _selectionStartIndex = selectionStartIndex
            _selectionEndIndex = selectionEndIndex
            _contextSide = contextSide
        End Sub

        ''' <summary>The 0-based start of the context in the text, and its length.</summary>
        Public Function GetContextStartIndexAndLength() As (start As Integer, length As Integer)
            If _contextSide = ContextSide.Left Then
                Dim paragraphStart = If(_selectionStartIndex = 0, 0, _text.LastIndexOfAny(ParagraphBreaks, _selectionStartIndex - 1) + 1)
                Dim start = Math.Max(paragraphStart, _selectionStartIndex - MaxContextLength)
                Return (start, _selectionStartIndex - start)
            End If
            Dim paragraphEnd = _text.IndexOfAny(ParagraphBreaks, _selectionEndIndex)
            If paragraphEnd < 0 Then paragraphEnd = _text.Length
            Return (_selectionEndIndex, Math.Min(paragraphEnd, _selectionEndIndex + MaxContextLength) - _selectionEndIndex)
        End Function
    End Class
End Namespace
