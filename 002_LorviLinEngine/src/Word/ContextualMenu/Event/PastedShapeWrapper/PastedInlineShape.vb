' Wraps a pasted Word inline shape together with the selection context recorded before the paste.
' The wrapper lets callers delete the shape, locate it, recognise it when it is selected again and
' restore the earlier selection.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Engine.Word.ContextualMenu.ExcelLink

Namespace Word.ContextualMenu.Event.PastedShapeWrapper
  Public Class PastedInlineShape
    Implements IPastedInlineElement

    Private ReadOnly _inlineShape As InlineShape
    Private ReadOnly _selection As ISelection


    Public Sub New(inlineShape As InlineShape, selection As ISelection)
      _inlineShape = inlineShape
      _selection = selection
    End Sub

    Public Sub Delete() Implements IPastedInlineElement.Delete
      _inlineShape.Delete()
    End Sub

    Public Function GetRange() As Range Implements IPastedInlineElement.GetRange
      Return _inlineShape.Range
    End Function

    Public Function IsSelected(selection As Selection) As Boolean Implements IPastedInlineElement.IsSelected
      If selection.InlineShapes.Count = 0 Then
        Return False
      End If

      ' Word collections are 1-based; only the first inline shape of the selection is compared,
      ' and it is matched by EditID rather than by object reference.
      Dim selectedInlineShape As InlineShape = selection.InlineShapes(1)

      Return selectedInlineShape IsNot Nothing AndAlso selectedInlineShape.EditID = _inlineShape.EditID
    End Function

    Public Function GetSelectionContext() As ISelection Implements IPastedInlineElement.GetSelectionContext
      Return _selection
    End Function
  End Class
End Namespace
