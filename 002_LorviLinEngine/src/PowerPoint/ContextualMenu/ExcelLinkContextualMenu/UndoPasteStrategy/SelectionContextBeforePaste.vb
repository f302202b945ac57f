' Holds the selection state recorded before a paste as read-only values fixed at construction: the
' caret's text index, the destination shape, whether one shape was selected, the table cell's text
' frame, the edition mode flag and a snapshot of the destination shape. UndoPasteStrategyFactory
' reads these values together with the after-paste context to choose how the paste is undone.
Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy

    Public Class SelectionContextBeforePaste
        Implements ISelectionContextBeforePaste

#Region "Getter"
        ''' <summary>
        ''' The factory treats -1 as a destination that cannot hold text; in edition mode,
        ''' UndoPastedText uses the value as the first character to delete.
        ''' </summary>
        Public ReadOnly Property TextRangeIndex As Integer Implements ISelectionContextBeforePaste.TextRangeIndex
        Public ReadOnly Property DestinationShape As Microsoft.Office.Interop.PowerPoint.Shape Implements ISelectionContextBeforePaste.DestinationShape
        Public ReadOnly Property SingleShapeSelected As Boolean Implements ISelectionContextBeforePaste.SingleShapeSelected
        ''' <summary>
        ''' UndoPastedTextInTableCell restores the margins, anchors and orientation from this when a
        ''' cell was pasted into a table in edition mode.
        ''' </summary>
        Public ReadOnly Property SelectedCellTextFrame As TextFrameInfo Implements ISelectionContextBeforePaste.SelectedCellTextFrame
        Public ReadOnly Property IsEditionMode As Boolean Implements ISelectionContextBeforePaste.IsEditionMode
        ''' <summary>
        ''' May be Nothing; the factory checks for that before it reads HasTable.
        ''' </summary>
        Public ReadOnly Property DestinationShapeSnapshot As IShapeSnapshot Implements ISelectionContextBeforePaste.DestinationShapeSnapshot

#End Region

#Region "Constructor"
        Public Sub New(textRangeIndex As Integer,
                       destinationShape As Microsoft.Office.Interop.PowerPoint.Shape,
                       singleShapeSelected As Boolean,
                       selectedCellTextFrame As TextFrameInfo,
                       isEditionMode As Boolean,
                       destShapeSnapshot As IShapeSnapshot)

            _TextRangeIndex = textRangeIndex
            _DestinationShape = destinationShape
            _SingleShapeSelected = singleShapeSelected
            _SelectedCellTextFrame = selectedCellTextFrame
            _IsEditionMode = isEditionMode
            _DestinationShapeSnapshot = destShapeSnapshot
        End Sub
#End Region

    End Class
End Namespace
