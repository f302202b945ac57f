' Lets a shape inside a PowerPoint group be replaced without losing the group. When the shape
' belongs to a group, its parent group is ungrouped recursively into a tree of Group and Leaf
' nodes. The caller's updater then produces the new shape, the leaf that held the old shape's Id
' is pointed at it, and the tree is grouped again from the innermost groups outward. Shapes
' outside any group go straight to the updater.
Imports System.Runtime.CompilerServices
Imports LorviLin.Engine.Tools.Extensions
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Namespace ImportExcel.LorviLinLink
    Public Class PowerPointGroupPreserver
        Public Shared Function HandleGroupStructureDuringUpdate(shapeToUpdate As MsPowerPoint.Shape, updater As Func(Of MsPowerPoint.Shape)) As MsPowerPoint.Shape
            If shapeToUpdate.IsPartOfGroup Then
                Return UpdateChildShape(shapeToUpdate, updater)
            Else
                Return updater.Invoke()
            End If
        End Function

        Private Shared Function GetGroupStructure(sh As MsPowerPoint.Shape, slide As MsPowerPoint.Slide) As IGroupedShapeNode
            If sh.IsGroupShape Then
                ' Ungrouping changes the slide itself, so the structure has to be captured before
                ' the updater runs and rebuilt by Regroup afterwards.
                Dim list = sh.Ungroup.ToList
                Return New Group(list.Select(Function(s) GetGroupStructure(s, slide)), slide)
            Else
                Return New Leaf(sh)
            End If
        End Function

        Private Shared Function UpdateChildShape(shapeToUpdate As MsPowerPoint.Shape, updater As Func(Of MsPowerPoint.Shape)) As MsPowerPoint.Shape
            Dim groupStruct = GetGroupStructure(shapeToUpdate.ParentGroup, shapeToUpdate.ParentSlide)
            ' The Id is taken before the updater runs so that the old shape's leaf can still be
            ' found afterwards.
            Dim shapeId = shapeToUpdate.Id
            Dim newShape = updater.Invoke()
            groupStruct.Replace(shapeId, newShape)
            groupStruct.Regroup()
            ' The new shape itself is returned, not the regrouped group.
            Return newShape
        End Function

        Private Interface IGroupedShapeNode
            Sub Replace(id As Integer, shape As MsPowerPoint.Shape)
            Function Regroup() As MsPowerPoint.Shape
        End Interface

        Private Class Leaf
            Implements IGroupedShapeNode
            Private _shape As MsPowerPoint.Shape
            Private _id As Integer

            Public Sub New(shape As MsPowerPoint.Shape)
                _shape = shape
                _id = shape.Id
            End Sub

            Public Function Regroup() As MsPowerPoint.Shape Implements IGroupedShapeNode.Regroup
                Return _shape
            End Function

            Public Sub Replace(id As Integer, shape As MsPowerPoint.Shape) Implements IGroupedShapeNode.Replace
                If _id = id Then
                    _shape = shape
                    ' The stored Id now follows the new shape, so any later Replace must use the
                    ' new shape's Id.
                    _id = shape.Id
                End If
            End Sub
        End Class

        Private Class Group
            Implements IGroupedShapeNode
            Private ReadOnly _parentSlide As MsPowerPoint.Slide
            Private Property Children As List(Of IGroupedShapeNode)

            Public Sub New(childNodes As IEnumerable(Of IGroupedShapeNode), parentSlide As MsPowerPoint.Slide)
                _parentSlide = parentSlide
                Me.Children = childNodes.ToList
            End Sub

            Public Function Regroup() As MsPowerPoint.Shape Implements IGroupedShapeNode.Regroup
                Dim childrenNewShapes = Children.Select(Function(child) child.Regroup).ToList
                ' Children regroup first, so the slide's shape list is read only afterwards. Shape
                ' Ids are mapped to 1-based positions because Shapes.Range takes indexes: for
                ' example, Ids 5, 9 and 12 map to 1, 2 and 3, and children with Ids 9 and 12
                ' become Range({2, 3}).
                Dim shapes = _parentSlide.Shapes.ToList
                Dim ids = Enumerable.Range(0, shapes.Count).ToDictionary(Function(i) shapes(i).Id, Function(i) i + 1)

                Dim merged = childrenNewShapes.Select(Function(shape) ids(shape.Id)).ToArray

                Return _parentSlide.Shapes.Range(merged).Group()
            End Function

            Public Sub Replace(id As Integer, shape As MsPowerPoint.Shape) Implements IGroupedShapeNode.Replace
                Children.ForEach(Sub(child) child.Replace(id, shape))
            End Sub
        End Class
    End Class
End Namespace
