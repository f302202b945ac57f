' Chooses, for a source PowerPoint custom layout, the closest layout among the available ones. An
' available layout whose name matches the source's, ignoring case, is returned at once. Otherwise
' each candidate is paired with the source in a comparator holding value snapshots of both
' layouts' placeholders and non-placeholder shapes. Each comparator pairs up shapes with the
' Hungarian solver over per-shape distances and blends a placeholder score with a background
' score. The candidate with the lowest blended distance wins. Every interop read happens while the
' comparators are built, so the distance work can run on a worker thread.
Imports LorviLin.Common.Helpers.HungarianAlgorithm
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.Models
    Public Class LayoutMatchingByWeightedDistance
        Implements ILayoutMatchingStrategy

        ''' <summary>
        ''' Scores how far one candidate layout is from the source; a lower score means a closer
        ''' match.
        ''' </summary>
        Private Class CustomLayoutsComparator
            Private ReadOnly _sourceLayout As CustomLayoutWithReleventShapes
            Private ReadOnly _possibleLayout As CustomLayoutWithReleventShapes

            Public Sub New(sourceLayout As CustomLayoutWithReleventShapes, possibleLayout As CustomLayoutWithReleventShapes)
                _sourceLayout = sourceLayout
                _possibleLayout = possibleLayout
            End Sub

            Public ReadOnly Property PossibleLayouName As String
                Get
                    Return _possibleLayout.Name
                End Get
            End Property

            ''' <summary>
            ''' Placeholders count four times as much as background shapes: a placeholder score of
            ''' 0.1 and a background score of 0.5 give (0.4 + 0.5) / 5 = 0.18.
            ''' </summary>
            Public Function Distance() As Double
                Dim placeholdersDistance As Double = DistanceBetweenShapes(_sourceLayout.ReleventShapesPlaceholders, _possibleLayout.ReleventShapesPlaceholders)
                Dim background As Double = DistanceBetweenShapes(_sourceLayout.ReleventBackgroundShapesInPossibleLayout, _possibleLayout.ReleventBackgroundShapesInPossibleLayout)
                Return (4 * placeholdersDistance + 1 * background) / 5
            End Function

            ''' <summary>
            ''' Orders the two lists so the cost matrix always has at least as many rows as columns;
            ''' on equal counts otherShapes becomes the row list. Row shapes call Distance, so their
            ''' own layout's size is used to normalise left and top offsets.
            ''' </summary>
            Private Function DistanceBetweenShapes(shapes As List(Of Shape), otherShapes As List(Of Shape)) As Double
                Dim shapeFromLayoutWithMostShapes As List(Of Shape)
                Dim shapeFromLayoutWithFewerShapes As List(Of Shape)
                If shapes.Count > otherShapes.Count Then
                    shapeFromLayoutWithMostShapes = shapes
                    shapeFromLayoutWithFewerShapes = otherShapes
                Else
                    shapeFromLayoutWithMostShapes = otherShapes
                    shapeFromLayoutWithFewerShapes = shapes
                End If

                Return GetCosts(shapeFromLayoutWithMostShapes, shapeFromLayoutWithFewerShapes)
            End Function

            ''' <summary>
            ''' Averages the optimal pairing cost over the larger list's count. Shapes left over in
            ''' the larger list therefore raise the average. Two empty lists score 0, and one empty
            ''' list against a non-empty one scores the maximum of 1.
            ''' </summary>
            Private Function GetCosts(
                ByVal biggerListOfShapes As List(Of Shape), ByVal smallerListOfShapes As List(Of Shape)) As Double
                If biggerListOfShapes.Count = 0 Then
                    Return 0
                End If

                If smallerListOfShapes.Count = 0 Then
                    Return 1
                End If

                ' Rows are shapes from the larger list and columns shapes from the smaller one;
                ' the matrix goes through SquareArray with 0.3 before matching.
                Dim costsMat As Double(,) = BuildCostsMatrix(biggerListOfShapes, smallerListOfShapes)
                Dim squaredCostsMat As Double(,) = LorviLin.Common.Extensions.ArrayExtensions.SquareArray(costsMat, 0.3)
                Dim matched As Integer() = HungarianSolver.FindMinimalMatching(squaredCostsMat)
                Dim countLargeList As Integer = biggerListOfShapes.Count

                ' With 3 shapes against 2 and a summed matching score of 0.6, the result is 0.6 /
                ' 3 = 0.2.
                Dim cumulatedCost = HungarianSolver.GetCumulatedMatchingScore(squaredCostsMat, matched) / countLargeList
                Return cumulatedCost
            End Function

            Private Function BuildCostsMatrix(
                shapeFromLayoutWithMorePlaceholders As List(Of Shape), shapeFromLayoutWithFewerShapes As List(Of Shape)) As Double(,)
                ' Upper bounds are inclusive in VB, so Count - 1 gives exactly Count rows and
                ' columns.
                Dim costMat = New Double(shapeFromLayoutWithMorePlaceholders.Count - 1, shapeFromLayoutWithFewerShapes.Count - 1) {}
                For i As Integer = 0 To shapeFromLayoutWithMorePlaceholders.Count - 1
                    For j As Integer = 0 To shapeFromLayoutWithFewerShapes.Count - 1
                        costMat(i, j) = shapeFromLayoutWithMorePlaceholders(i).Distance(shapeFromLayoutWithFewerShapes(j))
                    Next
                Next

                Return costMat
            End Function
        End Class

        ''' <summary>
        ''' Holds a layout's name with its filtered placeholder shapes and filtered non-placeholder
        ''' shapes. It is used for the source layout as well as for the candidates.
        ''' </summary>
        Private Class CustomLayoutWithReleventShapes
            Public Sub New(
                name As String, releventShapesPlaceholders As List(Of Shape), releventBackgroundShapesInPossibleLayout As List(Of Shape)
            )
                Me.Name = name
                Me.ReleventShapesPlaceholders = releventShapesPlaceholders
                Me.ReleventBackgroundShapesInPossibleLayout = releventBackgroundShapesInPossibleLayout
            End Sub

            Public ReadOnly Property Name As String
            Public ReadOnly Property ReleventShapesPlaceholders As List(Of Shape)
            Public ReadOnly Property ReleventBackgroundShapesInPossibleLayout As List(Of Shape)
        End Class

        ''' <summary>
        ''' Value snapshot of one interop shape's geometry and kind. Distance therefore reads no COM
        ''' objects.
        ''' </summary>
        Private Structure Shape
            Private ReadOnly _left As Double
            Private ReadOnly _top As Double
            Private ReadOnly _height As Double
            Private ReadOnly _width As Double
            ''' <summary>
            ''' Size of the layout the shape came from. It scales left and top offsets to a 0-to-1
            ''' range.
            ''' </summary>
            Private ReadOnly _customLayoutHeight As Single
            Private ReadOnly _customLayoutWidth As Single
            Private ReadOnly _type As CustomShapeType
            Private ReadOnly _orientation As Orientation

            ''' <summary>
            ''' Returns 0 for zero width instead of dividing by zero. The relevance filters keep
            ''' only shapes with positive size, so matched shapes have a positive ratio.
            ''' </summary>
            Private ReadOnly Property HeightWidthRatio As Double
                Get
                    If _width = 0 Then
                        Return 0
                    End If

                    Return _height / _width
                End Get
            End Property

            Private Enum CustomShapeType
                PlaceholderBody
                PlaceholderObject
                PlaceHolderOther
                Shape
            End Enum

            Private Enum Orientation
                Vertical
                Horizontal
                Square
            End Enum

            Private Sub New(
                ByVal left As Double, ByVal top As Double, ByVal height As Double, ByVal width As Double, ByVal type As CustomShapeType,
                ByVal orientation As Orientation, ByVal reference As CustomLayout
            )
                _left = left
                _top = top
                _height = height
                _width = width
                _customLayoutHeight = reference.Height
                _customLayoutWidth = reference.Width
                _type = type
                _orientation = orientation
            End Sub

            ''' <summary>
            ''' Reads everything it needs from the interop shape straight away, so later comparisons
            ''' do not depend on the interop shape.
            ''' </summary>
            Public Shared Function Create(shape As Microsoft.Office.Interop.PowerPoint.Shape, referenceCustomLayout As CustomLayout) As Shape
                Dim type As CustomShapeType = GetShapeType(shape)
                Dim orientation As Orientation = GetOrientationType(shape)
                Return New Shape(shape.Left, shape.Top, shape.Height, shape.Width, type, orientation, referenceCustomLayout)
            End Function

            ''' <summary>
            ''' Unweighted mean of seven measures, each between 0 and 1 when the layout size is
            ''' positive, so the result also lies between 0 and 1.
            ''' </summary>
            Public Function Distance(ByVal other As Shape) As Double
                Return (1 * LeftDistance(other) + 1 * TopDistance(other) + 1 * HeightDistance(other) + 1 * WidthDistance(other) +
                       1 * TypeDistance(other) + 1 * HeightWidthRatioDistance(other) + 1 * OrientationDistance(other)) / 7
            End Function

            ''' <summary>
            ''' Offset as a share of this shape's layout width, capped at 1: lefts of 100 and 300 on
            ''' a 960-wide layout give 200 / 960 ≈ 0.21.
            ''' </summary>
            Private Function LeftDistance(ByVal other As Shape) As Double
                Return Math.Min(Math.Abs(_left - other._left) / _customLayoutWidth, 1)
            End Function

            Private Function TopDistance(ByVal other As Shape) As Double
                Return Math.Min(Math.Abs(_top - other._top) / _customLayoutHeight, 1)
            End Function

            ''' <summary>
            ''' Relative difference against the larger height: heights 200 and 300 give 100 / 300 ≈
            ''' 0.33. Two zero heights count as identical, which avoids dividing by zero.
            ''' </summary>
            Private Function HeightDistance(ByVal other As Shape) As Double
                If _height = 0 AndAlso other._height = 0 Then
                    Return 0
                End If

                Return Math.Abs(_height - other._height) / Math.Max(_height, other._height)
            End Function

            ''' <summary>
            ''' Same relative measure as HeightDistance, applied to widths.
            ''' </summary>
            Private Function WidthDistance(ByVal other As Shape) As Double
                If _width = 0 AndAlso other._width = 0 Then
                    Return 0
                End If

                Return Math.Abs(_width - other._width) / Math.Max(_width, other._width)
            End Function

            ''' <summary>
            ''' Body and object placeholders count as close (0.2), any other type mismatch counts
            ''' fully (1).
            ''' </summary>
            Private Function TypeDistance(ByVal other As Shape) As Double
                If _type = other._type Then
                    Return 0
                End If

                ' AndAlso binds tighter than OrElse, so this tests the two body/object pairings in
                ' either order.
                If _type = CustomShapeType.PlaceholderBody AndAlso other._type = CustomShapeType.PlaceholderObject OrElse
                   _type = CustomShapeType.PlaceholderObject AndAlso other._type = CustomShapeType.PlaceholderBody Then
                    Return 0.2
                End If

                Return 1
            End Function

            ''' <summary>
            ''' Matching orientations cost 0, a square against anything else costs 0.2, and
            ''' horizontal against vertical costs 1. The throw is reached only for a value outside
            ''' the three enum members.
            ''' </summary>
            Private Function OrientationDistance(ByVal other As Shape) As Double
                Select Case _orientation
                    Case Orientation.Horizontal
                        If other._orientation = Orientation.Horizontal Then
                            Return 0
                        End If

                        If other._orientation = Orientation.Square Then
                            Return 0.2
                        End If

                        If other._orientation = Orientation.Vertical Then
                            Return 1
                        End If
                        Exit Select

                    Case Orientation.Vertical
                        If other._orientation = Orientation.Vertical Then
                            Return 0
                        End If

                        If other._orientation = Orientation.Square Then
                            Return 0.2
                        End If

                        If other._orientation = Orientation.Horizontal Then
                            Return 1
                        End If
                        Exit Select

                    Case Orientation.Square
                        If other._orientation = Orientation.Horizontal Then
                            Return 0.2
                        End If

                        If other._orientation = Orientation.Vertical Then
                            Return 0.2
                        End If

                        If other._orientation = Orientation.Square Then
                            Return 0
                        End If
                        Exit Select
                End Select

                Throw New ArgumentException("Unknown orientation")
            End Function

            ''' <summary>
            ''' One minus the ratio of the smaller height/width ratio to the larger: ratios 0.5 and
            ''' 1 give 1 - 0.5 = 0.5, and equal ratios give 0.
            ''' </summary>
            Private Function HeightWidthRatioDistance(ByVal other As Shape) As Double
                Dim otherRatio = other.HeightWidthRatio
                Return 1 - (Math.Min(HeightWidthRatio, otherRatio) / Math.Max(HeightWidthRatio, otherRatio))
            End Function

            ''' <summary>
            ''' Only exactly equal width and height count as square, so a 100 × 101 shape is
            ''' vertical.
            ''' </summary>
            Private Shared Function GetOrientationType(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As Orientation
                If shape.Width > shape.Height Then
                    Return Orientation.Horizontal
                End If

                If shape.Height > shape.Width Then
                    Return Orientation.Vertical
                End If

                Return Orientation.Square
            End Function

            ''' <summary>
            ''' Placeholders are split by their placeholder type. Every non-placeholder shape maps
            ''' to Shape.
            ''' </summary>
            Private Shared Function GetShapeType(ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As CustomShapeType
                Select Case shape.Type
                    Case Microsoft.Office.Core.MsoShapeType.msoPlaceholder
                        If shape.PlaceholderFormat.Type = PpPlaceholderType.ppPlaceholderBody Then
                            Return CustomShapeType.PlaceholderBody
                        ElseIf shape.PlaceholderFormat.Type = PpPlaceholderType.ppPlaceholderObject Then
                            Return CustomShapeType.PlaceholderObject
                        Else
                            Return CustomShapeType.PlaceHolderOther
                        End If

                    Case Else
                        Return CustomShapeType.Shape

                End Select
            End Function
        End Structure

        ''' <summary>
        ''' Builds both snapshots eagerly on the calling thread, so all interop property reads
        ''' happen here and not inside Distance.
        ''' </summary>
        Private Function GetCustomLayoutComparator(
            sourceLayout As CustomLayout, possibleLayout As CustomLayout
        ) As CustomLayoutsComparator
            Dim sourceReleventShapesPlaceholders = GetReleventShapesPlaceholders(sourceLayout)
            Dim possibleLayoutReleventShapesPlaceholders = GetReleventShapesPlaceholders(possibleLayout)
            Dim sourceLayoutBackgroundShapes = GetRelevantBackgroundShapes(sourceLayout)
            Dim possibleLayoutBackgroundShapes = GetRelevantBackgroundShapes(possibleLayout)
            Dim layoutSourceWithShapes As New CustomLayoutWithReleventShapes(
                sourceLayout.Name, sourceReleventShapesPlaceholders, sourceLayoutBackgroundShapes)
            Dim possibleLayoutWithShapes As New CustomLayoutWithReleventShapes(
                possibleLayout.Name, possibleLayoutReleventShapesPlaceholders, possibleLayoutBackgroundShapes)
            Dim comparator As New CustomLayoutsComparator(layoutSourceWithShapes, possibleLayoutWithShapes)
            Return comparator
        End Function

        Private Function GetReleventShapesPlaceholders(ByVal customLayout As CustomLayout) As List(Of Shape)
            ' ToList forces every snapshot to be created now rather than when the distance is
            ' computed.
            Return GetRelevantPlaceholders(customLayout).Select(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) GetShapeFromInteropShape(customLayout, shape)).ToList()
        End Function

        Private Function GetRelevantBackgroundShapes(ByVal customLayout As CustomLayout) As List(Of Shape)
            Return GetRelevantBackgroundInteropShapes(customLayout).Select(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) GetShapeFromInteropShape(customLayout, shape)).ToList()
        End Function

        Private Function GetShapeFromInteropShape(ByVal customLayout As CustomLayout, ByVal shape As Microsoft.Office.Interop.PowerPoint.Shape) As Shape
            Return LayoutMatchingByWeightedDistance.Shape.Create(shape, customLayout)
        End Function

        Private Function GetRelevantPlaceholders(sourceLayout As CustomLayout) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
            ' Footer, slide number and date placeholders are left out of placeholder matching.
            Dim placeHoldersIgnored As PpPlaceholderType() = {
                PpPlaceholderType.ppPlaceholderFooter, PpPlaceholderType.ppPlaceholderSlideNumber,
                PpPlaceholderType.ppPlaceholderDate}
            ' Keeps placeholders with positive height and width, which also keeps the ratio and
            ' size measures free of zero widths for these shapes.
            Return LorviLin.Engine.Tools.Extensions.PptShapesExtensions.ToList(sourceLayout.Shapes).
                Where(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) shape.Type = Microsoft.Office.Core.MsoShapeType.msoPlaceholder).
                Where(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) shape.Height > 0 AndAlso shape.Width > 0).
                Where(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) Not placeHoldersIgnored.Contains(shape.PlaceholderFormat.Type)).ToList()
        End Function

        Private Function GetRelevantBackgroundInteropShapes(sourceLayout As CustomLayout) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
            ' Background shapes are every non-placeholder shape of positive size, so shapes with
            ' no area do not affect the score.
            Return LorviLin.Engine.Tools.Extensions.PptShapesExtensions.ToList(sourceLayout.Shapes).
                Where(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) shape.Type <> Microsoft.Office.Core.MsoShapeType.msoPlaceholder).
                Where(Function(shape As Microsoft.Office.Interop.PowerPoint.Shape) shape.Height > 0 AndAlso shape.Width > 0).
                ToList()
        End Function

        Public Async Function MatchLayoutAsync(
            ByVal sourceLayout As CustomLayout, ByVal availableLayouts As IEnumerable(Of CustomLayout)
        ) As Task(Of CustomLayout) Implements ILayoutMatchingStrategy.MatchLayoutAsync

            ' Materialised once because the list is searched up to three times below.
            Dim listAvailableLayouts As List(Of CustomLayout) = availableLayouts.ToList()
            ' The name shortcut ignores case and returns the first layout whose name matches,
            ' without computing any distances.
            Dim sameNameLayout As CustomLayout =
                    listAvailableLayouts.FirstOrDefault(Function(customLayout) customLayout.Name.ToLower() = sourceLayout.Name.ToLower())
            If Not IsNothing(sameNameLayout) Then
                Return sameNameLayout
            End If

            ' Building the comparators here reads all interop shapes on the caller's thread before
            ' the background task starts.
            Dim customLayoutsComparators As List(Of CustomLayoutsComparator) = listAvailableLayouts.Select(Function(layout As CustomLayout) GetCustomLayoutComparator(sourceLayout, layout)).ToList()
            ' The task evaluates only the snapshot structures. OrderBy is stable, so on a tied
            ' distance the earlier layout in availableLayouts wins. An empty availableLayouts
            ' makes First throw InvalidOperationException.
            Dim nearestLayoutName As String = Await Task.Run(Function() customLayoutsComparators.OrderBy(Function(distance) distance.Distance()).First().PossibleLayouName)

            ' The winner is found again by its exact, case-sensitive name, and the first layout
            ' bearing that name is returned.
            Return listAvailableLayouts.First(Function(layout As CustomLayout) layout.Name = nearestLayoutName)
        End Function
    End Class
End Namespace
