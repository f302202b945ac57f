' Contract for a settable content string that raises ContentChanged, an event without arguments.
Option Explicit On
Option Strict On
Option Infer Off

Imports LorviLin.Engine.Tools.UI.WPF.RichTextBoxes.Inlines

Namespace Tools.UI.WPF.RichTextBoxes
Public Interface IRichTextBoxPartsSource

  Event ContentChanged()

  Property Content As String

End Interface

End Namespace
