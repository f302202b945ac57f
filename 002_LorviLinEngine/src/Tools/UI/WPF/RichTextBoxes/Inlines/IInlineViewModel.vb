' Read-only view of an inline: its start, length and end positions, its text and its serialized
' content.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.UI.WPF.RichTextBoxes.Inlines
Public Interface IInlineViewModel

  ReadOnly Property Start As Integer

  ReadOnly Property Length As Integer

  ReadOnly Property [End] As Integer

  ReadOnly Property Text As String

  ReadOnly Property SerializedContent As String

End Interface
End Namespace
