' Makes shapes match a reference shape along one axis, in both position and extent. Bottom is
' folded into Top and Right into Left, so only the near edge and the size along that axis are
' copied. The position, size and name of the reference are read once when the fixer is built. Fix
' moves each shape and then resizes it, locking the aspect ratio for the resize on shape types
' that should not be distorted. Focuser shows guides at both ends of the reference span.
Imports Microsoft.Office.Core
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.SlideCheck.Fixers

Friend Class ShapeAlignmentResizeFixer : Implements IFixer
    Private ReadOnly _location As ILocation
    Public ReadOnly Property ReferencePosition As Single
    Public ReadOnly Property ReferenceSize As Single
    Public ReadOnly Property ShapeName As String
    Public ReadOnly Property ReferenceShape As IShapeFromSlide
    Public ReadOnly Property AlignmentType As AlignmentType
    Public ReadOnly Property Shapes As IEnumerable(Of IShapeFromSlide)

    Public ReadOnly Property Context As String Implements IFixer.Context
        Get
            Return String.Format(Common.Language.Messages.PowerPoint.SlideCheck.SolutionContext.ShapeResizeAlignment, ShapeName, ReferencePosition.ToString("F1", LangManager.LorviLinUICulture))
        End Get
    End Property

    Public ReadOnly Property Focuser As IFocuser Implements IFixer.Focuser
        Get
            Dim min As Single = ReferencePosition
            ' The two guides mark the start and end of the reference span. For example, position
            ' 100 and size 50 give guides at 100 and 150.
            Dim max As Single = ReferencePosition + ReferenceSize
            Dim alreadyAlignedShapes = Shapes.Where(AddressOf IsAlreadyAligned).ToList()
            Dim shapesToAlign = Shapes.Except(alreadyAlignedShapes).ToList()
            Dim overlayAlignmentFocuser As OverlayAlignmentFocuser = New OverlayAlignmentFocuser(AlignmentType, alreadyAlignedShapes, shapesToAlign, New List(Of Single) From {min, max})
            Return New Focuser(_location, {overlayAlignmentFocuser})
        End Get
    End Property

    Private Function IsAlreadyAligned(shape As IShapeFromSlide) As Boolean
        Dim position = PositionGetter(AlignmentType).Invoke(shape)
        Dim size = SizeGetter(AlignmentType).Invoke(shape)
        Dim isPositionAligned As Boolean = ShapeAlignmentChecker.IsDifferenceSignificant(position, ReferencePosition)
        Dim isSizeAligned = ShapeAlignmentChecker.IsDifferenceSignificant(size, ReferenceSize)
        ' A shape is counted in the first list only when both the position test and the size test
        ' return True.
        Return isPositionAligned AndAlso isSizeAligned
    End Function

    ''' <param name="shapes">shapes to align</param>
    ''' <param name="ref">reference shape to align to</param>
    ''' <param name="alignmentType">reference point for the ref shape to fix the left</param>
    Public Sub New(location As ILocation, shapes As IEnumerable(Of IShapeFromSlide), ref As IShapeFromSlide, alignmentType As AlignmentType)
        _location = location
        _Shapes = shapes
        ' Matching the top and the height also matches the bottom. For example, a Bottom request
        ' against a reference with top 40 and height 60 copies 40 and 60, so both bottoms end at
        ' 100.
        If alignmentType = SlideCheck.AlignmentType.Bottom Then alignmentType = SlideCheck.AlignmentType.Top
        If alignmentType = SlideCheck.AlignmentType.Right Then alignmentType = SlideCheck.AlignmentType.Left
        _AlignmentType = alignmentType
        ' The getters use the mapped type, so the values read here match the setters used in Fix.
        _ReferencePosition = PositionGetter(alignmentType).Invoke(ref)
        _ReferenceSize = SizeGetter(alignmentType).Invoke(ref)
        _ShapeName = ref.Name
        _ReferenceShape = ref
    End Sub

    Public Sub Fix() Implements IFixer.Fix
        If Shapes Is Nothing Then Return
        For Each shape In Shapes
            ' The position is set before the size, so the resize starts from the reference edge.
            PositionSetter(AlignmentType).Invoke(shape, ReferencePosition)
            Dim myShapeType As MsoShapeType = shape.Type
            ' The lock is applied only when the shape is unlocked and its type should not be
            ' distorted. Shapes that were already locked keep their setting and are left alone
            ' afterward.
            Dim notLockedAspectRatio = Not shape.Geometry.LockAspectRatio AndAlso myShapeType.ShouldNotBeDistorted()
            Try
                If notLockedAspectRatio Then shape.Geometry.LockAspectRatio = True
                SizeSetter(AlignmentType).Invoke(shape, ReferenceSize)
            Finally
                ' Finally restores the unlocked state even if the resize throws, so the shape's
                ' original setting is not lost.
                If notLockedAspectRatio Then shape.Geometry.LockAspectRatio = False
            End Try
        Next
    End Sub

End Class

End Namespace
