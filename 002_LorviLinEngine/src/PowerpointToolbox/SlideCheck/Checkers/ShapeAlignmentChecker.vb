' Flags groups of slide shapes whose edges are nearly but not exactly aligned, and produces
' warnings that carry fixers. Check filters the slide's pertinent shapes, then runs one pass per
' edge: top, left, bottom and right. Each pass sorts shapes by that edge, gets groups of almost
' aligned shapes from MisAlignmentDetector, and turns each group into a resize or an alignment
' warning. Only warnings with at least one fixer are kept. Non-placeholder shapes already warned
' about on top are left out of the bottom pass, and left likewise feeds right.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.ShapeAlignment

Namespace PowerpointToolbox.SlideCheck.Checkers
    Friend Class ShapeAlignmentChecker
        Implements IChecker(Of Locations.SlideLocation)

        ''' <summary>
        ''' This is the largest spread between sizes, in the units SizeGetter returns, for which a
        ''' group is treated as a resize case rather than plain alignment.
        ''' </summary>
        Public Const DifferenceUpperBound As Single = 10
        ''' <summary>
        ''' This is the smallest spread between a group's extreme values that counts as visible. A
        ''' group spanning less is treated as already aligned.
        ''' </summary>
        Public Const SignificantDifferenceForEdges As Single = 0.5
        ''' <summary>
        ''' This is a fixed-point format with one decimal, so 12.34 formats as "12.3".
        ''' </summary>
        Public Const SingleNumberFormat As String = "F1"
        Public ReadOnly Property Name As String = "ShapeAlignmentChecker" Implements IChecker(Of Locations.SlideLocation).Name
        Public Shared Function IsDifferenceSignificant(d1 As Single, d2 As Single) As Boolean
            Return Math.Abs(d1 - d2) < 0.5
        End Function

        Public Function Check(slideLocation As Locations.SlideLocation) As IEnumerable(Of Warnings.IWarning(Of Locations.ILocation)) Implements IChecker(Of Locations.SlideLocation).Check
            Dim shapes = ShapeFilter.GetShapesPertinentForAlignment(slideLocation)
            ' Placeholders stay in the shape list for grouping, and the same placeholders are also
            ' passed separately to every warning.
            Dim placeholders = shapes.Where(Function(s) s.IsPlaceholder).ToList()
            Dim topWarnings = GetAlignmentWarnings(shapes, placeholders, slideLocation, AlignmentType.Top)
            Dim leftWarnings = GetAlignmentWarnings(shapes, placeholders, slideLocation, AlignmentType.Left)
            ' Only non-placeholder shapes from top warnings are excluded, so a placeholder can
            ' still take part in the bottom pass.
            Dim shapesThatHadAWarning = GetShapesButNotPlaceholders(topWarnings)
            Dim bottomWarnings = GetAlignmentWarnings(shapes.Except(shapesThatHadAWarning).ToList(), placeholders, slideLocation, AlignmentType.Bottom)
            Dim shapesThatHadAWarning2 = GetShapesButNotPlaceholders(leftWarnings)
            Dim rightWarnings = GetAlignmentWarnings(shapes.Except(shapesThatHadAWarning2).ToList(), placeholders, slideLocation, AlignmentType.Right)
            ' Union drops duplicate warnings according to the warnings' own equality, and ToList
            ' materialises the combined result.
            Return topWarnings.Union(leftWarnings).Union(bottomWarnings).Union(rightWarnings).ToList()
        End Function

        Private Shared Function GetAlignmentWarnings(shapes As List(Of Adapters.IShapeFromSlide),
                                                     validPlaceholders As List(Of Adapters.IShapeFromSlide),
                                                     slideLocation As Locations.SlideLocation,
                                                     alignmentType As AlignmentType) As List(Of Warnings.IShapeAlignmentWarning)
            ' Sorting by the edge coordinate first hands the detector the shapes in ascending
            ' order of that edge.
            Dim singleDelegate = alignmentType.PositionGetter()
            Dim sortedShapes = shapes.OrderBy(singleDelegate).ToList()
            Dim groups = ShapeAlignment.MisAlignmentDetector.GetAlmostAlignedShapesByGroup(sortedShapes, singleDelegate)
            Return CreateWarningsFromGroups(validPlaceholders, slideLocation, alignmentType, groups)
        End Function
        Private Shared Function CreateWarningsFromGroups(
                                                validPlaceholders As List(Of Adapters.IShapeFromSlide),
                                                slideLocation As Locations.SlideLocation,
                                                alignmentType As AlignmentType,
                                                almostAlignedShapesByGroup As List(Of List(Of Adapters.IShapeFromSlide))) _
            As List(Of Warnings.IShapeAlignmentWarning)
            'For each group, if this group should be aligned and has a fixer
            Return almostAlignedShapesByGroup.Select(Function(almostAlignedShapes) CreateWarning(slideLocation, alignmentType, almostAlignedShapes, validPlaceholders)) _
                .Where(Function(warning) warning IsNot Nothing).ToList()
        End Function
        Private Shared Function CreateWarning(slideLocation As Locations.SlideLocation, alignmentType As AlignmentType,
                                              almostAlignedShapes As List(Of Adapters.IShapeFromSlide),
                                              validPlaceholders As List(Of Adapters.IShapeFromSlide)) As Warnings.IShapeAlignmentWarning
            If ShouldShapeBeAligned(almostAlignedShapes, alignmentType) Then
                Dim warning As Warnings.IShapeAlignmentWarning
                If IsValidResizeGroup(almostAlignedShapes, alignmentType) Then
                    'resize with width or height
                    warning = New Warnings.ShapeAlignmentResizeWarning(almostAlignedShapes, validPlaceholders, slideLocation, alignmentType)
                Else
                    ' Alignment
                    warning = New Warnings.ShapeAlignmentWarning(almostAlignedShapes, validPlaceholders, slideLocation, alignmentType)
                End If
                ' A warning with no fixers becomes Nothing, and CreateWarningsFromGroups filters
                ' those out, so only correctable groups are reported.
                Return If(warning.Fixers.Any(), warning, Nothing)
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' A single shape, or a group whose shapes are all centered for this alignment, is never
        ''' flagged. Otherwise both this edge and the opposite edge must spread by at least 0.5. For
        ''' example, tops at 100 and 100.2 return False even if the bottoms differ by 3.
        ''' </summary>
        Private Shared Function ShouldShapeBeAligned(group As List(Of Adapters.IShapeFromSlide), alignmentType As AlignmentType) As Boolean
            If group.Count <= 1 Then
                Return False
            End If
            If CenterChecking.AllShapesAreCentered(group, alignmentType) Then
                Return False
            End If

            Dim misalignmentVisible = IsMisalignmentVisible(group, alignmentType.PositionGetter())
            Dim misalignmentVisibleOnOppositeCotes = IsMisalignmentVisible(group, alignmentType.Opposite().PositionGetter())
            Return If(misalignmentVisible, misalignmentVisibleOnOppositeCotes, False)
        End Function

        ''' <summary>
        ''' Sizes must spread by at most 10 and by at least 0.5. Widths 200 and 204 spread 4 and
        ''' give a resize warning. Widths 200 and 215, or 200 and 200.3, fall back to alignment.
        ''' </summary>
        Private Shared Function IsValidResizeGroup(shapes As List(Of Adapters.IShapeFromSlide), alignmentType As AlignmentType) As Boolean
            Dim singleDelegate = alignmentType.SizeGetter()
            Dim max = CDec(shapes.Max(singleDelegate))
            Dim min = CDec(shapes.Min(singleDelegate))
            Dim d = Math.Abs(max - min)

            Dim isAlmostEqual = Convert.ToSingle(d) <= DifferenceUpperBound
            Dim misalignmentVisible = IsMisalignmentVisible(shapes, alignmentType.SizeGetter())

            Return If(isAlmostEqual, misalignmentVisible, False)
        End Function

        ''' <summary>
        ''' The result depends only on the span between the largest and smallest values, not on the
        ''' edge's direction. Values go through Decimal before subtracting and back to Single for
        ''' the compare, so 100.0 and 100.6 give 0.6, which is visible.
        ''' </summary>
        Private Shared Function IsMisalignmentVisible(shapes As List(Of Adapters.IShapeFromSlide), singleDelegate As Func(Of Adapters.IShapeFromSlide, Single)) As Boolean
            'Choose max and min even when alignment is on the right or bottom
            Dim max = CDec(shapes.Max(singleDelegate))
            Dim min = CDec(shapes.Min(singleDelegate))
            Dim d = Math.Abs(max - min)
            Return Convert.ToSingle(d) >= SignificantDifferenceForEdges
        End Function

        ''' <summary>
        ''' Shapes are collected from every warning with placeholders left out. A shape that sits in
        ''' several warnings appears once per warning.
        ''' </summary>
        Private Shared Function GetShapesButNotPlaceholders(shapeAlignmentWarnings As List(Of Warnings.IShapeAlignmentWarning)) As List(Of Adapters.IShapeFromSlide)
            Return shapeAlignmentWarnings.SelectMany(Function(w) w.WarningShapes.Where(Function(shape) Not shape.IsPlaceholder)).ToList()
        End Function

    End Class
End Namespace
