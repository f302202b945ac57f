' Records a shape's state: its position and size, visibility, shape type, text range, table,
' whether it is an empty placeholder, and the shape ids of its parent slide. Every property is
' settable so that the values can be filled in.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
    Public Interface IShapeSnapshot
        Property ParentSlideShapesId As List(Of Integer)
        Property IsEmptyPlaceholder As Boolean
        Property Visible As MsoTriState
        Property TextRange As TextRange
        Property HasTable As Boolean
        Property Table As Table
        Property Left As Single
        Property Top As Single
        Property Height As Single
        Property Width As Single
        Property Type As MsoShapeType
    End Interface
End Namespace
