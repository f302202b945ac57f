' A span of text inside a shape: its shape location, the parent and sub text ranges, the text, a
' settable start and length, the index of the last character, and whether the span is a word.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Locations
Public Interface ITextLocation
    Inherits ILocation

    ReadOnly Property ShapeLocation As IShapeLocation
    ReadOnly Property ParentTextRange As ITextRangeAdapter
    ReadOnly Property SubTextRange As ITextRangeAdapter
    ReadOnly Property Text As String
    ''' <summary>
    ''' This start is 0-based. Add 1 before passing it to ITextRangeAdapter.GetSubTextRange, which
    ''' expects a 1-based start.
    ''' </summary>
    Property StartIndexInShapeText0Based As Integer
    ReadOnly Property LastCharIndex As Integer
    Property Length As Integer
    ReadOnly Property IsAWord As Boolean
End Interface

End Namespace
