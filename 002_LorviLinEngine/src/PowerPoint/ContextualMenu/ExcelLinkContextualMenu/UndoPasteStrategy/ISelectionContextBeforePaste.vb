' Selection state recorded before a paste: the destination shape and its snapshot, the text range
' index, the selected cell text frame, and whether a single shape was selected or editing was
' under way.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
    Public Interface ISelectionContextBeforePaste
        ReadOnly Property TextRangeIndex As Integer
        ReadOnly Property DestinationShape As Shape
        ReadOnly Property SingleShapeSelected As Boolean
        ReadOnly Property SelectedCellTextFrame As TextFrameInfo
        ReadOnly Property IsEditionMode As Boolean
        ReadOnly Property DestinationShapeSnapshot As IShapeSnapshot
    End Interface
End Namespace
