' Defines the event payloads of the contextual-menu flow: a wrapper for a newly pasted element,
' the same wrapper when that element is selected again, and the Word Selection carried by a
' selection change.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.Event

Namespace Word.ContextualMenu.Event
  Public Class LastPastedInlineElementSelected
    Implements IEvent

    Public ReadOnly Property PastedInlineElement As PastedShapeWrapper.IPastedInlineElement

    Public Sub New(pastedInlineElement As PastedShapeWrapper.IPastedInlineElement)
      Me.PastedInlineElement = pastedInlineElement
    End Sub
  End Class

  ''' <summary>
  ''' Because this class is Friend, only this assembly can create or handle selection-change events.
  ''' </summary>
  Friend Class SelectionChanged
    Implements IEvent

    Public ReadOnly Selection As Selection

    Public Sub New(selection As Selection)
      Me.Selection = selection
    End Sub
  End Class

  Public Class InlineElementPasted
    Implements IEvent

    Public ReadOnly Property PastedInlineElement As PastedShapeWrapper.IPastedInlineElement
    Public Sub New(pastedInlineElement As PastedShapeWrapper.IPastedInlineElement)
      Me.PastedInlineElement = pastedInlineElement
    End Sub
  End Class
End Namespace
