' Contract with MarkForDeletion and an event, MarkedForDeletion, that carries no arguments.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.UI.WPF.RichTextBoxes.Inlines
Public Interface IDeletableInlineViewModel

  Event MarkedForDeletion()

  Sub MarkForDeletion()

End Interface


End Namespace
