' Holds the values of a shape as read before a paste, behind IShapeSnapshot, and can copy them
' from any object exposing the same member names.
Imports System.Collections.Generic
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class ShapeSnapshot
    Implements IShapeSnapshot
    Public Property ParentSlideShapesId As List(Of Integer) Implements IShapeSnapshot.ParentSlideShapesId
    Public Property IsEmptyPlaceholder As Boolean Implements IShapeSnapshot.IsEmptyPlaceholder
    Public Property Visible As MsoTriState Implements IShapeSnapshot.Visible
    Public Property TextRange As TextRange Implements IShapeSnapshot.TextRange
    Public Property HasTable As Boolean Implements IShapeSnapshot.HasTable
    Public Property Table As Table Implements IShapeSnapshot.Table
    Public Property Left As Single Implements IShapeSnapshot.Left
    Public Property Top As Single Implements IShapeSnapshot.Top
    Public Property Height As Single Implements IShapeSnapshot.Height
    Public Property Width As Single Implements IShapeSnapshot.Width
    Public Property Type As MsoShapeType Implements IShapeSnapshot.Type

    ''' <summary>
    ''' The parameter is Object, so each member is resolved at run time by late binding, and a
    ''' missing member fails only when it is read. The id list, text range and table are assigned as
    ''' references, so the copy shares them with the source rather than duplicating them.
    ''' </summary>
    Public Shared Function GetSnapshotCopy(snapshot As Object) As IShapeSnapshot
        Dim shapeSnapshot = New ShapeSnapshot()
        shapeSnapshot.ParentSlideShapesId = snapshot.ParentSlideShapesId
        shapeSnapshot.IsEmptyPlaceholder = snapshot.IsEmptyPlaceholder
        shapeSnapshot.Visible = snapshot.Visible
        shapeSnapshot.TextRange = snapshot.TextRange
        shapeSnapshot.HasTable = snapshot.HasTable
        shapeSnapshot.Table = snapshot.Table
        shapeSnapshot.Left = snapshot.Left
        shapeSnapshot.Top = snapshot.Top
        shapeSnapshot.Height = snapshot.Height
        shapeSnapshot.Width = snapshot.Width
        shapeSnapshot.Type = snapshot.Type
        Return shapeSnapshot
    End Function
End Class
End Namespace
