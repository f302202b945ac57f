' Represents one open contextual menu by the pasted element it offers to link to Excel.
Imports LorviLin.Engine.Word.ContextualMenu.Event

Namespace Word.ContextualMenu.ExcelLink
  Public Class ExcelLinkContextualMenu

    Public ReadOnly Property PastedElement As PastedShapeWrapper.IPastedInlineElement

    Public Sub New(pastedElement As PastedShapeWrapper.IPastedInlineElement)
      Me.PastedElement = pastedElement
    End Sub
  End Class
End Namespace
