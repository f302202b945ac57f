' Decides whether a group of slide shapes shares a common center. It uses horizontal centers for
' left or right alignment and vertical centers for any other type. Each center is derived from the
' shape's geometry and compared with the first shape's center, within a tolerance of one unit.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Checkers.ShapeAlignment

    ''' <summary>
    ''' Alignment logic: on centers
    ''' </summary>
    Friend Class CenterChecking

        Public Const SignificantDifferenceForCenters As Single = 1

        Public Shared Function AllShapesAreCentered(group As List(Of IShapeFromSlide), alignmentType As AlignmentType) As Boolean
            Dim referenceShape = group.First()
            Select Case alignmentType
                Case AlignmentType.Left, AlignmentType.Right
                    ' Every shape, the reference included, must lie less than one unit from the
                    ' first shape's center. For example, Left 10 and Width 40 give a center of 30,
                    ' and Left 20 and Width 19 give 29.5; the gap of 0.5 passes. An empty group
                    ' makes First throw.
                    Return group.All(Function(sh) IsDifferenceSignificant(GetHorizontalCenter(referenceShape), GetHorizontalCenter(sh)))
                Case Else
                    Return group.All(Function(sh) IsDifferenceSignificant(GetVerticalCenter(referenceShape), GetVerticalCenter(sh)))
            End Select
        End Function

        Private Shared Function IsDifferenceSignificant(d1 As Single, d2 As Single) As Boolean
            Return Math.Abs(d1 - d2) < SignificantDifferenceForCenters
        End Function

        Private Shared Function GetHorizontalCenter(sh As IShapeFromSlide) As Single
            Return sh.Geometry.Left + sh.Geometry.Width / 2
        End Function

        Private Shared Function GetVerticalCenter(sh As IShapeFromSlide) As Single
            Return sh.Geometry.Top + sh.Geometry.Height / 2
        End Function
    End Class
End Namespace
