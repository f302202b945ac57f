' Converts between a text string and a sequence of EditableInlineUIContainer parts; ToParts also
' takes a cursor position.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Engine.Tools.UI.WPF.RichTextBoxes.Inlines

Namespace Tools.UI.WPF.RichTextBoxes
Public Interface ITextToPartsConversionService

  Function FromParts(blocks As IEnumerable(Of EditableInlineUIContainer)) As String

  Function ToParts(sourceText As String, cursorPosition As Integer) As IEnumerable(Of EditableInlineUIContainer)

End Interface

End Namespace
