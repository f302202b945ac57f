Imports LorviLin.Common.Attributes

Namespace PowerPoint.Footnotes
  ''' <summary>
  ''' Both records are kept in presentation tags, so renaming or retyping a field can stop tags
  ''' saved earlier from being read back. The preview record keeps text only, with no position.
  ''' </summary>
  Public Module FootnoteData
    ''' <summary>
    ''' Class used to serialize the slide view footnotes
    ''' </summary>
    <Serializable>
    <SerializedIn("FootnoteModule", Method.Serialization, "Presentation tags")>
    Public Class FootnoteInfo
      ''' <summary>
      ''' Text of the footnote
      ''' </summary>
      Public Data As String

      ''' <summary>
      ''' Position left of the footnote
      ''' </summary>
      Public Left As Single

      ''' <summary>
      ''' Position top of the footnote
      ''' </summary>
      Public Top As Single
    End Class

    ''' <summary>
    ''' Class used to serialize the preview slide view footnotes
    ''' </summary>
    <Serializable>
    <SerializedIn("FootnoteModule", Method.Serialization, "Presentation tags")>
    Public Class FootnotePreviewInfo
      ''' <summary>
      ''' Text of the footnote
      ''' </summary>
      Public Data As String
    End Class
  End Module
End Namespace
