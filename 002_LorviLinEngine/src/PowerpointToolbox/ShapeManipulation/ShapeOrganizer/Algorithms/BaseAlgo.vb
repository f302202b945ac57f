' Base class for shape-organizing algorithms: subclasses supply GetResults, while this class drops
' table-of-contents header and footer shapes from a selection through the injected detector and
' offers shared routines that put shapes into reading order. Line-based ordering groups shapes
' into rows, where vertically overlapping shapes chain together transitively, then sorts each row
' by X; column-based ordering does the same with the axes swapped. The shared helpers compare
' shapes through their wrappers and remove duplicates by Shape.Id.
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports Microsoft.Office.Interop

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms
    Public MustInherit Class BaseAlgo
        Protected ListOfShapes As IList(Of MsPowerPoint.Shape)
        Protected Container As Model.Container
        Private ReadOnly _tocHeaderOrFooterDetector As ITocHeaderOrFooterDetector

        Public Sub New(tocHeaderOrFooterDetector As ITocHeaderOrFooterDetector)
            _tocHeaderOrFooterDetector = tocHeaderOrFooterDetector
        End Sub

        Public MustOverride Function GetResults() As List(Of Model.Solution)

        ''' <summary>
        ''' ByRef lets the caller's variable receive the filtered list. An empty result raises
        ''' ErrorMessageException with the invalid-selection message, so callers can rely on a
        ''' non-empty list afterwards.
        ''' </summary>
        Protected Sub FilterShapeListFromLorviLinTocShapes(ByRef shapeList As IList(Of MsPowerPoint.Shape))
            shapeList = _tocHeaderOrFooterDetector.RemoveHeadersAndFootersFromList(shapeList)

            If shapeList.Count = 0 Then
                Throw New ErrorMessageException(Messages.PowerPoint.ShapeManipulation.Organizer.InvalidSelection)
            End If
        End Sub

        ''' <summary>
        ''' Wraps each shape, orders the wrappers, then unwraps them. The caller's variable ends up
        ''' pointing at a new list.
        ''' </summary>
        Friend Shared Sub OrderShapesLineBased(ByRef shapes As List(Of Microsoft.Office.Interop.PowerPoint.Shape))
            Dim shapeList = shapes.Select(Function(sh) New Model.ShapeSizeAndPositionWrapper(sh)).ToList()
            OrderListLineBased(shapeList)
            shapes = shapeList.Select(Function(shW) shW.Shape).ToList()
        End Sub

        ''' <summary>
        ''' Precondition: the list is non-empty, because First is called on it. The Sort also
        ''' reorders the caller's original list in place before the parameter is replaced with a new
        ''' list at the end.
        ''' </summary>
        Friend Shared Sub OrderListLineBased(ByRef listOfShapes As List(Of Model.ShapeSizeAndPositionWrapper))
            listOfShapes.Sort(Function(x, y) If(x.Location.Y < y.Location.Y, -1, 0))

            Dim listOrdered As New List(Of Model.ShapeSizeAndPositionWrapper)
            Dim listToUse As New List(Of Model.ShapeSizeAndPositionWrapper)
            listToUse.AddRange(listOfShapes)

            Dim actualShape = listToUse.First
            ' The full list is searched, not just the pending shapes. A shape always matches
            ' itself when its height is not negative, so the seed row contains at least the first
            ' shape.
            Dim listOnSameLine = LineIntersection(actualShape, listOfShapes)
            Dim listNotFinal As New List(Of Model.ShapeSizeAndPositionWrapper)
            listNotFinal.AddRange(listOnSameLine)

            ' Each outer pass completes one row. For example, with A (Y 0, H 40), B (Y 10, H 40)
            ' and C (Y 100, H 20), A's midpoint 20 lies in B's span 10..50, giving row {A, B}. C's
            ' midpoint 110 matches neither, so its set {C} shares nothing with the row, the row
            ' closes, and {C} seeds the next pass.
            While listToUse.Count > 0 AndAlso Not listOrdered.Count = listOfShapes.Count
                ' Keeps merging while the latest probe's matches overlap the growing row. Shapes
                ' reached only through another row member join too, so rows form by chaining.
                While HaveCommonElement(listNotFinal, listOnSameLine)
                    RemoveElements(listToUse, listOnSameLine)
                    listNotFinal.AddRange(listOnSameLine)
                    DistinctList(listNotFinal)
                    If listToUse.Count = 0 Then Exit While
                    actualShape = listToUse.First
                    listOnSameLine = LineIntersection(actualShape, listOfShapes)
                    ' Makes sure the probe set is never empty, so an unmatched shape still gets a
                    ' row of its own.
                    If listOnSameLine.Count = 0 Then
                        listOnSameLine.Add(actualShape)
                    End If
                End While
                listNotFinal.Sort(Function(x, y) If(x.Location.X < y.Location.X, -1, 0))

                listOrdered.AddRange(listNotFinal)
                listNotFinal.Clear()
                ' The probe set that ended the inner loop becomes the seed of the next row.
                listNotFinal.AddRange(listOnSameLine)
            End While

            listOfShapes = New List(Of Model.ShapeSizeAndPositionWrapper)
            listOfShapes.AddRange(listOrdered)
        End Sub

        ''' <summary>
        ''' Mirror of OrderListLineBased: groups shapes whose horizontal midpoints overlap into
        ''' columns, orders each column by Y, then appends it.
        ''' </summary>
        Friend Shared Sub OrderListColumnBased(ByRef listOfShapes As List(Of Model.ShapeSizeAndPositionWrapper))
            listOfShapes.Sort(Function(x, y) If(x.Location.X < y.Location.X, -1, 0))

            Dim listOrdered As New List(Of Model.ShapeSizeAndPositionWrapper)
            Dim listToUse As New List(Of Model.ShapeSizeAndPositionWrapper)
            listToUse.AddRange(listOfShapes)

            Dim actualShape = listToUse.First
            Dim listOnSameLine = ColumnIntersection(actualShape, listOfShapes)
            Dim listNotFinal As New List(Of Model.ShapeSizeAndPositionWrapper)
            listNotFinal.AddRange(listOnSameLine)

            While listToUse.Count > 0 AndAlso Not listOrdered.Count = listOfShapes.Count
                While HaveCommonElement(listNotFinal, listOnSameLine)
                    RemoveElements(listToUse, listOnSameLine)
                    listNotFinal.AddRange(listOnSameLine)
                    DistinctList(listNotFinal)
                    If listToUse.Count = 0 Then Exit While
                    actualShape = listToUse.First
                    listOnSameLine = ColumnIntersection(actualShape, listOfShapes)
                    If listOnSameLine.Count = 0 Then
                        listOnSameLine.Add(actualShape)
                    End If
                End While
                listNotFinal.Sort(Function(x, y) If(x.Location.Y < y.Location.Y, -1, 0))

                listOrdered.AddRange(listNotFinal)
                listNotFinal.Clear()
                listNotFinal.AddRange(listOnSameLine)
            End While

            listOfShapes = New List(Of Model.ShapeSizeAndPositionWrapper)
            listOfShapes.AddRange(listOrdered)
        End Sub

        ''' <summary>
        ''' Matching sets taken from the full list repeat shapes already in the row, so entries with
        ''' the same Shape.Id are removed. The For bounds are fixed on entry, which is why the index
        ''' checks guard against the list shrinking.
        ''' </summary>
        Private Shared Sub DistinctList(ByRef list As List(Of Model.ShapeSizeAndPositionWrapper))

            For i = 0 To list.Count - 1
                If i >= list.Count Then Exit Sub
                For j = 0 To list.Count - 1
                    If j >= list.Count Then Exit For
                    If i = j Then Continue For
                    If list(i).Shape.Id = list(j).Shape.Id Then
                        list.RemoveAt(j)
                    End If
                Next
            Next
        End Sub

        Private Shared Function LineIntersection(ByRef sourceShape As Model.ShapeSizeAndPositionWrapper, ByRef list As List(Of Model.ShapeSizeAndPositionWrapper)) As List(Of Model.ShapeSizeAndPositionWrapper)
            Dim source = sourceShape
            Return list.FindAll(Function(item) ShapesOnSameLine(source, item))
        End Function

        ''' <summary>
        ''' True when either shape's vertical midpoint falls within the other's top-to-bottom span,
        ''' bounds included. For example, Y 0 and H 40 give midpoint 20, which lies inside a shape
        ''' spanning 15..25.
        ''' </summary>
        Private Shared Function ShapesOnSameLine(ByRef shape1 As Model.ShapeSizeAndPositionWrapper, ByRef shape2 As Model.ShapeSizeAndPositionWrapper) As Boolean
            Dim yMiddleShape1 = shape1.Location.Y + (shape1.Shape.Height / 2)
            Dim yMiddleShape2 = shape2.Location.Y + (shape2.Shape.Height / 2)
            Return (yMiddleShape1 >= shape2.Location.Y AndAlso yMiddleShape1 <= (shape2.Location.Y + shape2.Shape.Height)) OrElse (yMiddleShape2 >= shape1.Location.Y AndAlso yMiddleShape2 <= (shape1.Location.Y + shape1.Shape.Height))
        End Function

        Private Shared Function ColumnIntersection(ByRef sourceShape As Model.ShapeSizeAndPositionWrapper, ByRef list As List(Of Model.ShapeSizeAndPositionWrapper)) As List(Of Model.ShapeSizeAndPositionWrapper)
            Dim source = sourceShape
            Return list.FindAll(Function(item) ShapesOnSameColumn(source, item))
        End Function

        ''' <summary>
        ''' Same test on the horizontal axis, using Location.X and Width.
        ''' </summary>
        Private Shared Function ShapesOnSameColumn(ByRef shape1 As Model.ShapeSizeAndPositionWrapper, ByRef shape2 As Model.ShapeSizeAndPositionWrapper) As Boolean
            Dim xMiddleShape1 = shape1.Location.X + (shape1.Shape.Width / 2)
            Dim xMiddleShape2 = shape2.Location.X + (shape2.Shape.Width / 2)
            Return (xMiddleShape1 >= shape2.Location.X AndAlso xMiddleShape1 <= (shape2.Location.X + shape2.Shape.Width)) OrElse (xMiddleShape2 >= shape1.Location.X AndAlso xMiddleShape2 <= (shape1.Location.X + shape1.Shape.Width))
        End Function

        ''' <summary>
        ''' Compares with List.Contains, so the result depends on the wrapper's equality rather than
        ''' on Shape.Id.
        ''' </summary>
        Private Shared Function HaveCommonElement(ByRef list1 As List(Of Model.ShapeSizeAndPositionWrapper), ByRef list2 As List(Of Model.ShapeSizeAndPositionWrapper)) As Boolean
            For Each item In list1
                If list2.Contains(item) = True Then Return True
            Next
            For Each item In list2
                If list1.Contains(item) = True Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes only the first occurrence of each item from the pending list.
        ''' </summary>
        Private Shared Sub RemoveElements(ByRef list As List(Of Model.ShapeSizeAndPositionWrapper), ByRef toRemove As List(Of Model.ShapeSizeAndPositionWrapper))
            For Each item In toRemove
                If list.Contains(item) = True Then list.Remove(item)
            Next
        End Sub
    End Class
End Namespace
