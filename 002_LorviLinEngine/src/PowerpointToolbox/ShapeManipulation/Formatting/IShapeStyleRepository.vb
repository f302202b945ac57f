' Store of shape styles that raises Updated. It lists styles read-only, adds from a style, renames
' by returning a style, and deletes a batch, returning a list.
Imports System.Collections.Generic
Namespace PowerpointToolbox.ShapeManipulation.Formatting

    Public Interface IShapeStyleRepository
        Event Updated()
        Function GetStyles() As IReadOnlyList(Of IShapeStyle)
        Sub AddFrom(newStyle As IShapeStyle)
        Function Rename(style As IShapeStyle, newName As String) As IShapeStyle

        Function Delete(styles As IEnumerable(Of IShapeStyle)) As List(Of IShapeStyle)
    End Interface

End Namespace
