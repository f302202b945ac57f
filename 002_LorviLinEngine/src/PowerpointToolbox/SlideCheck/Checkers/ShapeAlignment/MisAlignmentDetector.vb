' Finds groups of shapes that are nearly aligned along one coordinate, which a caller-supplied
' delegate returns. Shapes are cut into runs of list neighbours, and each run is split into shapes
' lying inside another member and the rest. Each part is then filtered by border, fill and text
' alignment, and the survivors are regrouped. The grouping step removes shapes from the list it
' receives, so the caller's list ends with at most one shape.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Checkers.ShapeAlignment
    Friend Class MisAlignmentDetector
        ''' <summary>
        ''' Only adjacent entries of orderedShapes are compared, so close shapes that are not
        ''' neighbours in its order end up in different groups.
        ''' </summary>
        Public Shared Function GetAlmostAlignedShapesByGroup(orderedShapes As List(Of IShapeFromSlide), positionDelegate As Func(Of IShapeFromSlide, Single)) As List(Of List(Of IShapeFromSlide))
            Dim alignedShapesGroupsBeforeSplittingContainerAndContained As List(Of List(Of IShapeFromSlide)) = CreateAlmostAlignedShapesGroups(orderedShapes, positionDelegate)
            Dim groupsBeforeFiltering As IEnumerable(Of List(Of IShapeFromSlide)) = alignedShapesGroupsBeforeSplittingContainerAndContained.SelectMany(AddressOf SplitInContainerAndContainedCategories).Select(AddressOf FilterShapesThatShouldNotBeAligned)
            ' Regrouping is needed because filtering can remove a middle shape: positions 0, 8 and
            ' 15 form one run, but once 8 is gone the gap of 15 splits the others.
            Return groupsBeforeFiltering.SelectMany(Function(group) CreateAlmostAlignedShapesGroups(group, positionDelegate)).ToList()
        End Function

        Private Shared Function CreateAlmostAlignedShapesGroups(orderedShapes As List(Of IShapeFromSlide), positionDelegate As Func(Of IShapeFromSlide, Single)) As List(Of List(Of IShapeFromSlide))
            Dim groups As New List(Of List(Of IShapeFromSlide))
            While orderedShapes.Count > 1
                ' The first shape always qualifies at index 0, and each later one is compared only
                ' with its predecessor. So 0, 8 and 16 chain into one group although the ends
                ' differ by 16.
                Dim groupOfShapes = orderedShapes.TakeWhile(Function(sh) ShapeShouldBeAlignedWithThePreviousOne(sh, orderedShapes, positionDelegate)).ToList()
                ' Removing the run lets the next pass start at the following shape. The loop stops
                ' with zero or one shape left, and a last lone shape is never grouped.
                orderedShapes.RemoveAll(AddressOf groupOfShapes.Contains)
                groups.Add(groupOfShapes)
            End While
            Return groups.Where(Function(group) group.Count > 1).ToList()
        End Function

        Private Shared Function SplitInContainerAndContainedCategories(similarlyPositionedShapes As List(Of IShapeFromSlide)) As List(Of List(Of IShapeFromSlide))
            ' Holds the shapes lying within another member's bounds. The test is inclusive, so two
            ' shapes with identical geometry both land here.
            Dim containers As List(Of IShapeFromSlide) = similarlyPositionedShapes.Where(Function(shape) ShapeIsContainedByAnother(shape, similarlyPositionedShapes)).ToList()
            Dim nonContainers As List(Of IShapeFromSlide) = similarlyPositionedShapes.Except(containers).ToList()
            Return {nonContainers, containers}.ToList()
        End Function

        Private Shared Function ShapeShouldBeAlignedWithThePreviousOne(sh As IShapeFromSlide, orderedShapes As List(Of IShapeFromSlide), positionDelegate As Func(Of IShapeFromSlide, Single)) As Boolean
            Dim index As Integer = orderedShapes.IndexOf(sh)
            Return index = 0 OrElse ShouldBeAligned(sh, orderedShapes(index - 1), positionDelegate)
        End Function

        Private Shared Function ShouldBeAligned(shape1 As IShapeFromSlide, shape2 As IShapeFromSlide, positionDelegate As Func(Of IShapeFromSlide, Single)) As Boolean
            Return TypeChecking.TypeIsSimilar(shape1, shape2) AndAlso ShapesAreCloseEnough(shape1, shape2, positionDelegate)
        End Function

        Private Shared Function ShapesAreCloseEnough(shape1 As IShapeFromSlide, shape2 As IShapeFromSlide, positionDelegate As Func(Of IShapeFromSlide, Single)) As Boolean
            ' Strictly less than 10 in the delegate's units: 100 and 109.5 match, but 100 and 110
            ' do not.
            Return Math.Abs(positionDelegate.Invoke(shape1) - positionDelegate.Invoke(shape2)) < 10
        End Function

        Private Shared Function ShapeIsContainedByAnother(shapeToTest As IShapeFromSlide, allShapes As List(Of IShapeFromSlide)) As Boolean
            Return allShapes.Any(Function(potentialContainer) shapeToTest IsNot potentialContainer AndAlso shapeToTest.Geometry.Left >= potentialContainer.Geometry.Left AndAlso shapeToTest.Geometry.Right <= potentialContainer.Geometry.Right AndAlso shapeToTest.Geometry.Top >= potentialContainer.Geometry.Top AndAlso shapeToTest.Geometry.Bottom <= potentialContainer.Geometry.Bottom)
        End Function

        Private Shared Function FilterShapesThatShouldNotBeAligned(shapes As List(Of IShapeFromSlide)) As List(Of IShapeFromSlide)
            RemoveShapesWithOrWithoutEdgesIfThereArentEnough(shapes)
            Return RemoveNoEdgeShapesWithNonPreponderantTextAlignments(shapes)
        End Function

        Private Shared Sub RemoveShapesWithOrWithoutEdgesIfThereArentEnough(shapes As List(Of IShapeFromSlide))
            Dim shapesWithEdges = shapes.Where(Function(shape) HasEdges(shape)).ToList()
            Dim shapesWithNoEdges = shapes.Except(shapesWithEdges).ToList()

            ' Works in place. One edged shape among three unedged ones leaves the three unedged
            ' shapes, and one of each leaves an empty list.
            If shapesWithEdges.Count = 1 Then
                shapes.Remove(shapesWithEdges.Single())
            End If
            If shapesWithNoEdges.Count = 1 Then
                shapes.Remove(shapesWithNoEdges.Single())
            End If
        End Sub

        Private Shared Function RemoveNoEdgeShapesWithNonPreponderantTextAlignments(shapes As List(Of IShapeFromSlide)) As List(Of IShapeFromSlide)
            ' Only all-unedged lists are narrowed to their most common text alignment. Ties go to
            ' the alignment met first, because GroupBy keeps first-appearance order and
            ' OrderByDescending is stable.
            If shapes.Any() AndAlso Not shapes.Any(Function(shape) HasEdges(shape)) Then
                Return shapes.GroupBy(Function(shape) shape.TextRange.Alignment).OrderByDescending(Function(gp) gp.Count()).First().ToList()
            End If

            Return shapes
        End Function

        Private Shared Function HasEdges(shape As IShapeFromSlide) As Boolean
            Return (shape.HasVisibleBorder OrElse shape.HasVisibleFill) OrElse ShapeFilter.IsSpecialShape(shape)
        End Function
    End Class
End Namespace
