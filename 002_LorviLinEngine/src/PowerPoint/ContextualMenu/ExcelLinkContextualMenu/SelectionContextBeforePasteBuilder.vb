' Captures what the user had selected just before a paste: whether the selection was text, the
' selected cell index and, when exactly one shape is selected, that shape with a ShapeSnapshot of
' its slide's shape ids, placeholder state, visibility, text, table and geometry. For a paste into
' a table cell it also wraps the selected cell's text frame.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class SelectionContextBeforePasteBuilder

    Public Shared Function BuildSelectionContextBeforePaste(selection As Selection, userPastedInTableCell As Boolean) As SelectionContextBeforePaste
        Dim pastedInTextRange = selection.Type = PpSelectionType.ppSelectionText
        Dim selectedCellIndex = selection.TryGetIndex()

        Dim selectedShapes = selection.SaferShapes()

        ' Only a single selected shape counts; with none or several, the shape, snapshot and text
        ' frame info stay Nothing.
        Dim shapeIsSelected = selectedShapes.Count = 1
        Dim destinationShape As Shape = Nothing
        Dim shapeSnapshot As ShapeSnapshot = Nothing
        Dim textFrameInfo As TextFrameInfo = Nothing
        If shapeIsSelected Then
            destinationShape = selectedShapes.Single()
            shapeSnapshot = BuildSnapshotOf(destinationShape)

            If userPastedInTableCell Then
                ' Can be Nothing when the shape is not a table or no selected cell is found, and
                ' TextFrameInfo is then built from Nothing.
                Dim selectedCellTextFrame As TextFrame = GetSelectedCellTextFrame(destinationShape)
                textFrameInfo = New TextFrameInfo(selectedCellTextFrame)
            End If
        End If

        Dim selectionContextBeforePaste = New SelectionContextBeforePaste(selectedCellIndex, destinationShape, shapeIsSelected, textFrameInfo, pastedInTextRange, shapeSnapshot)
        Return selectionContextBeforePaste
    End Function

    Public Shared Function BuildSnapshotOf(destinationShape As Shape) As ShapeSnapshot
        Dim shapeSnapshot = New ShapeSnapshot()
        ' Records the id of every shape on the parent slide at this moment, not only the
        ' destination's.
        shapeSnapshot.ParentSlideShapesId = GetShapesIdFrom(destinationShape)
        shapeSnapshot.IsEmptyPlaceholder = destinationShape.IsEmptyPlaceHolder()
        shapeSnapshot.Visible = destinationShape.Visible

        shapeSnapshot.TextRange = destinationShape.GetTextRangeOrNothing()
        shapeSnapshot.HasTable = destinationShape.IsTable()
        shapeSnapshot.Table = destinationShape.GetTableOrNothing()

        shapeSnapshot.Left = destinationShape.Left
        shapeSnapshot.Top = destinationShape.Top
        shapeSnapshot.Height = destinationShape.Height
        shapeSnapshot.Width = destinationShape.Width
        shapeSnapshot.Type = destinationShape.Type

        Return shapeSnapshot
    End Function

    Public Shared Function GetShapesIdFrom(destinationShape As Shape) As List(Of Integer)
        Return destinationShape.ParentSlide(). _
            ShapeList(). _
            Select(Function(shape) shape.Id).ToList()
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-table shape or when the table scan finds no selected cell;
    ''' otherwise returns the text frame of that cell.
    ''' </summary>
    Private Shared Function GetSelectedCellTextFrame(shape As Shape) As TextFrame
        If Not shape.IsTable Then
            Return Nothing
        End If

        Dim selectedCellIndex = PptTableExtensions.SlowGetSelectedCellIndex(shape.Table)
        If selectedCellIndex Is Nothing Then
            Return Nothing
        End If

        Dim selectedCell = selectedCellIndex.GetCellShapeIn(shape.Table)
        Return selectedCell.TextFrame
    End Function
End Class
End Namespace
