' Restores a recorded selection context by selecting the stored inline shape again.
Imports Microsoft.Office.Interop.Word

Namespace Word.ContextualMenu.ExcelLink
  Public Class InlineShapeSelection
    Implements ISelection
    Private ReadOnly _inlineShape As InlineShape
    Public Sub New(inlineShape As InlineShape)
      _inlineShape = inlineShape
    End Sub

    Public Sub Restore() Implements ISelection.Restore
      _inlineShape.Select()
    End Sub
  End Class
End Namespace
