' Finds the placeholder on a slide's custom layout that a given slide shape corresponds to.
' Candidates are layout shapes with the same shape type and placeholder type. A single candidate
' is returned directly; otherwise the first candidate whose position and size match within a
' tolerance is chosen, or Nothing if none does.
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Public Class PlaceholderSlideToLayoutMapper
    Implements IPlaceholderSlideToLayoutMapper

    ''' <summary>
    ''' Allowed difference passed to AlmostEquals for each of Left, Top, Width and Height.
    ''' </summary>
    Private Const Tolerance As Single = 0.5F

    Public Function GetCorrespondingLayoutShape(shape As IShapeFromSlide) As IShapeAdapter Implements IPlaceholderSlideToLayoutMapper.GetCorrespondingLayoutShape

        Dim masterShapes = shape.Slide.CustomLayout.Shapes
        Dim possibleMatchs = masterShapes.Where(Function(masterShape) AreSameType(shape, masterShape)).ToList()

        ' With exactly one candidate, geometry is not checked, so a moved or resized slide
        ' placeholder still maps to it.
        If possibleMatchs.Count = 1 Then
            Return possibleMatchs.Single()
        Else
            ' Covers zero or several candidates: with two body placeholders, the one whose box
            ' lines up with the slide shape wins; with none, Nothing is returned.
            Return possibleMatchs.FirstOrDefault(Function(masterShape) IsAMatch(shape, masterShape))
        End If
    End Function

    Private Shared Function AreSameType(shape As IShapeFromSlide, masterShape As IShapeAdapter) As Boolean
        Return shape.Type = masterShape.Type AndAlso shape.PlaceHolderType = masterShape.PlaceHolderType
    End Function

    Private Shared Function IsAMatch(shape As IShapeFromSlide, masterShape As IShapeAdapter) As Boolean
        Return (shape.Geometry.Left.AlmostEquals(masterShape.Geometry.Left, Tolerance) _
                AndAlso shape.Geometry.Top.AlmostEquals(masterShape.Geometry.Top, Tolerance) _
                AndAlso shape.Geometry.Width.AlmostEquals(masterShape.Geometry.Width, Tolerance) _
                AndAlso shape.Geometry.Height.AlmostEquals(masterShape.Geometry.Height, Tolerance))
    End Function
End Class
End Namespace
