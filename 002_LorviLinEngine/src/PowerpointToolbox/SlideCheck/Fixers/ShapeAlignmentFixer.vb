' Moves a set of shapes so that the coordinate chosen by the alignment type matches the reference
' shape's value for that type. That value is read once in the constructor. The focuser splits the
' shapes into two lists by comparing each with the stored value, then passes both lists and the
' value to an overlay focuser. Context shows the value with one decimal in the UI culture.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Focusers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Common.Language

Namespace PowerpointToolbox.SlideCheck.Fixers

Friend Class ShapeAlignmentFixer : Implements IFixer

    Private ReadOnly Property Location As ILocation

    Public ReadOnly Property ReferencePosition As Single
    Public ReadOnly Property ReferenceShape As IShapeFromSlide
    Public ReadOnly Property AlignmentType As AlignmentType
    Public ReadOnly Property ShapesToFix As IEnumerable(Of IShapeFromSlide)

    Public ReadOnly Property Context As String Implements IFixer.Context
        Get
            Return String.Format(Common.Language.Messages.PowerPoint.SlideCheck.SolutionContext.ShapeAlignment, ReferencePosition.ToString("F1", LangManager.LorviLinUICulture))
        End Get
    End Property

    Public ReadOnly Property Focuser As IFocuser Implements IFixer.Focuser
        Get
            Dim aligned = ShapesToFix.Where(AddressOf IsAlignedWithReference).ToList()
            ' Except returns the shapes not in the first list, and as a LINQ set operation it also
            ' drops duplicate entries.
            Dim toAlign = ShapesToFix.Except(aligned).ToList()
            Return CreateFocuser(aligned, toAlign)
        End Get
    End Property

    ''' <param name="shapesToFix">shapes to align</param>
    ''' <param name="referenceShape">reference shape to align to</param>
    ''' <param name="alignmentType">reference point for the ref shape to fix the left</param>
    Public Sub New(location As ILocation, shapesToFix As IEnumerable(Of IShapeFromSlide), referenceShape As IShapeFromSlide, alignmentType As AlignmentType)
        _Location = location
        _ShapesToFix = shapesToFix
        _ReferenceShape = referenceShape
        _AlignmentType = alignmentType
        ' The reference value is captured now, so later moves of the reference shape do not change
        ' what Fix applies or what Context shows.
        _ReferencePosition = PositionGetter(alignmentType).Invoke(referenceShape)
    End Sub

    Public Sub Fix() Implements IFixer.Fix
        ' A Nothing list is treated as having no shapes to move.
        If ShapesToFix Is Nothing Then Return
        For Each myShapeToFix In ShapesToFix
            ' Every shape gets the same stored value. For example, a stored 120.0 sets each
            ' shape's coordinate for this alignment type to 120.0.
            PositionSetter(AlignmentType).Invoke(myShapeToFix, ReferencePosition)
        Next
    End Sub

    Private Function IsAlignedWithReference(shape As IShapeFromSlide) As Boolean
        ' The result decides which of the two lists the Focuser puts this shape in.
        Return ShapeAlignmentChecker.IsDifferenceSignificant(PositionGetter(AlignmentType).Invoke(shape), ReferencePosition)
    End Function

    Private Function CreateFocuser(alreadyAlignedShapes As List(Of IShapeFromSlide), shapesToAlign As List(Of IShapeFromSlide)) As IFocuser
        ' The reference value is passed as a one-element list of guide positions.
        Dim overlayAlignmentFocuser As OverlayAlignmentFocuser = New OverlayAlignmentFocuser(AlignmentType, alreadyAlignedShapes, shapesToAlign, New List(Of Single) From {ReferencePosition})
        Return New Focuser(Location, {overlayAlignmentFocuser})
    End Function

End Class

End Namespace
