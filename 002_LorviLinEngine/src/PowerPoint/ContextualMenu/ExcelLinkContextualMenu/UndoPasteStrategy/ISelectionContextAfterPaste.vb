' Selection state after a paste, holding the pasted shape and a text range index.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
    Public Interface ISelectionContextAfterPaste
        ReadOnly Property PastedShape As Shape
        ReadOnly Property TextRangeIndex As Integer
    End Interface
End Namespace
