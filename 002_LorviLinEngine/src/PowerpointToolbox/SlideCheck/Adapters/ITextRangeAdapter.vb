' Wraps a PowerPoint text range: its text, runs, alignment, the proofing language of its first
' character and its highlight state. Checkers can take sub-ranges, measure where part of the text
' sits, and overwrite part of the text.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers

Namespace PowerpointToolbox.SlideCheck.Adapters
Public Interface ITextRangeAdapter
    ReadOnly Property Text As String
    ReadOnly Property Runs As IList(Of IRunAdapter)
    ReadOnly Property Start As Integer
    ReadOnly Property ProofingLanguageOfFirstCharater As SupportedProofingLanguage
    ReadOnly Property Alignment As PpParagraphAlignment
    ReadOnly Property Highlighted As Boolean
    ReadOnly Property Length As Integer
    Sub ClearHighlight()
    ''' <summary>
    ''' The two methods count from different bases, as their parameter names show. The third
    ''' character is start1Based 3 here but startIndex0Based 2 in GetPartialRectangle.
    ''' </summary>
    Function GetSubTextRange(start1Based As Integer, length As Integer) As ITextRangeAdapter
    Function GetPartialRectangle(startIndex0Based As Integer, length As Integer) As RectangleF
    Sub ReleaseUnderlyingComObject()
    Sub SetSubText(start As Integer, length As Integer, textToInsert As String)
End Interface
End Namespace
