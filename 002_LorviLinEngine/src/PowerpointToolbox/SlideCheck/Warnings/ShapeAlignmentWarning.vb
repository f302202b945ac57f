' Reports shapes on a slide whose positions along one alignment axis differ, and builds repairs
' that align them to a reference shape. The constructor stores the shapes and the slide's
' placeholders, then fills Fixers through GetFixers. GetFixers prefers a reference that is a
' placeholder or lines up with one on the opposite side, and otherwise offers one fixer per
' distinct reference position, in sorted order. The AreNearerThanMinimalDistance overloads decide
' closeness by calling ShapeAlignmentChecker.IsDifferenceSignificant.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
    Friend Class ShapeAlignmentWarning
        Implements IWarning(Of SlideLocation), IShapeAlignmentWarning

        Public ReadOnly Property AlignmentType As AlignmentType Implements IShapeAlignmentWarning.AlignmentType

        Public ReadOnly Property Fixers As List(Of IFixer) = New List(Of IFixer) Implements IWarning(Of SlideLocation).Fixers

        Public ReadOnly Property Location As SlideLocation Implements IWarning(Of SlideLocation).Location

        Public ReadOnly Property WarningShapes As List(Of IShapeFromSlide) Implements IShapeAlignmentWarning.WarningShapes

        Public ReadOnly Property Type As String = Messages.PowerPoint.SlideCheck.WarningType.ShapeAlignment Implements IWarning(Of SlideLocation).Type

        ''' <summary>
        ''' Placeholders on the slide, used only to decide which warning shapes get priority as the
        ''' alignment reference.
        ''' </summary>
        Private ReadOnly Property PlaceholdersInSlideValidForAlignment As List(Of IShapeFromSlide)

        Public Overridable ReadOnly Property Context As String Implements IWarning(Of SlideLocation).Context
            Get
                ' Max and Min need at least one warning shape. For positions 10 and 12.5 the
                ' difference is 2.5, which "F1" formats with one decimal in the UI culture.
                Dim maxPosition As Single = WarningShapes.Max(Function(shape) AlignmentType.PositionGetter()(shape))
                Dim minPosition As Single = WarningShapes.Min(Function(shape) AlignmentType.PositionGetter()(shape))
                Dim diffPosition As Single = maxPosition - minPosition
                Return String.Format(Messages.PowerPoint.SlideCheck.Context.ShapeAlignment, AlignmentType.Name, diffPosition.ToString("F1", LangManager.LorviLinUICulture))
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IWarning(Of SlideLocation).Description
            Get
                Return Messages.PowerPoint.SlideCheck.Description.ShapeAlignment
            End Get
        End Property

        Public ReadOnly Property ExtendedContext As String Implements IWarning(Of SlideLocation).ExtendedContext

        Public ReadOnly Property Focuser As Focusers.IFocuser Implements IWarning(Of SlideLocation).Focuser
            Get
                ' First needs at least one fixer. When GetFixers returned the empty list for an
                ' ambiguous reference, reading this throws, so callers should check Fixers before
                ' reading it.
                Return Fixers.First.Focuser
            End Get
        End Property

        Public Sub New(warningShapes As List(Of IShapeFromSlide), placeholdersInSlideValidForAlignment As List(Of IShapeFromSlide), location As ILocation, alignmentType As AlignmentType)
            Me.WarningShapes = warningShapes
            Me.PlaceholdersInSlideValidForAlignment = placeholdersInSlideValidForAlignment
            Me.Location = location
            Me.AlignmentType = alignmentType

            ' GetFixers reads every field assigned above, so this call must come last. Because
            ' GetFixers is Overridable and called from the constructor, an override runs before a
            ' derived class's constructor body has set that class's own fields.
            Fixers = GetFixers()
        End Sub

        Protected Overridable Function GetFixers() As List(Of IFixer)
            Dim shapesWithPriority As List(Of IShapeFromSlide) = GetShapesWithPriority()

            ' With two or more priority shapes, nothing is returned only when the check on their
            ' minimum and maximum is False. When it is True, the ElseIf builds one fixer on the
            ' first priority shape, as it also does for a single priority shape. With no priority
            ' shapes, the full ordered list is computed.
            If shapesWithPriority.Count > 1 AndAlso Not AreNearerThanMinimalDistance(shapesWithPriority, AlignmentType) Then
                ' We have more than one shape aligned to reference. This means the reference for alignment is ambiguous, thus returning no fixer.
                Return New List(Of IFixer)
            ElseIf shapesWithPriority.Count >= 1 Then
                Dim list As New List(Of IFixer) From {
                    New ShapeAlignmentFixer(Location, WarningShapes, shapesWithPriority.First(), AlignmentType)
                }
                Return list
            End If
            Return ComputeOrderedFixersList()
        End Function

        Protected Function GetShapesWithPriority() As List(Of IShapeFromSlide)
            ' A shape gets priority if it is a placeholder itself or if it passes the
            ' opposite-side check against any placeholder.
            Return WarningShapes.Where(Function(sh) sh.IsPlaceholder OrElse IsAlignedWithPlaceHolderInOppositeSide(sh)).ToList()
        End Function

        Private Function ComputeOrderedFixersList() As List(Of IFixer)
            Dim allFixers As New List(Of ShapeAlignmentFixer)
            ' Each warning shape is tried as the reference. For shapes A, B and C where the check
            ' holds for A and B, only A and C get fixers, because B is skipped as a duplicate of
            ' A's fixer.
            For Each referenceShape As IShapeFromSlide In WarningShapes
                Dim fixer As ShapeAlignmentFixer = GetShapeAlignmentFixerOrNothingIfItAlreadyExists(referenceShape, allFixers)
                If fixer IsNot Nothing Then
                    allFixers.Add(fixer)
                End If
            Next referenceShape
            ' The alternatives are ordered from the lowest reference position upward. An empty
            ' WarningShapes gives an empty list.
            Return allFixers.OrderBy(Function(fixer) fixer.ReferencePosition).Cast(Of IFixer).ToList()
        End Function

        Private Function GetShapeAlignmentFixerOrNothingIfItAlreadyExists(referenceShape As IShapeFromSlide, existingFixers As IEnumerable(Of ShapeAlignmentFixer)) As ShapeAlignmentFixer
            Dim alreadyAligned = existingFixers.Any(Function(fixer) AreNearerThanMinimalDistance(fixer.ReferenceShape, referenceShape, AlignmentType))
            If alreadyAligned Then
                Return Nothing
            Else
                Return New ShapeAlignmentFixer(Location, WarningShapes, referenceShape, AlignmentType)
            End If
        End Function

        Protected Function IsAlignedWithPlaceHolderInOppositeSide(shape As IShapeFromSlide) As Boolean
            ' Both positions are read with AlignmentType.Opposite, not with the warning's own
            ' axis.
            Return PlaceholdersInSlideValidForAlignment.Any(Function(placeholder) AreNearerThanMinimalDistance(placeholder, shape, AlignmentType.Opposite))
        End Function

        Protected Shared Function AreNearerThanMinimalDistance(shape1 As IShapeFromSlide, shape2 As IShapeFromSlide, alignmentType As AlignmentType) As Boolean
            Return ShapeAlignmentChecker.IsDifferenceSignificant(alignmentType.PositionGetter()(shape1), alignmentType.PositionGetter()(shape2))
        End Function

        Protected Shared Function AreNearerThanMinimalDistance(shapes As List(Of IShapeFromSlide), alignmentType As AlignmentType) As Boolean
            Dim positions As List(Of Single) = shapes.Select(Function(sh) alignmentType.PositionGetter()(sh)).ToList()
            ' Only the extremes matter: the whole group passes when the check holds for its
            ' minimum and maximum positions. An empty list makes Min throw.
            Return ShapeAlignmentChecker.IsDifferenceSignificant(positions.Min(), positions.Max())
        End Function
    End Class
End Namespace
