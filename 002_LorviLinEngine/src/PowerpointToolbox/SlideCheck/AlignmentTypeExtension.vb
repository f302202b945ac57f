' Maps each of the four alignment sides to a localized display name, to its opposite side, and to
' delegates that read or write the matching edge position and extent on a shape's geometry. Top
' and Bottom pair with Height, and Left and Right pair with Width, so a caller can pick its
' accessors once per side and then handle every side with the same code. Any value other than
' these four throws InvalidEnumArgumentException.
Imports System.ComponentModel
Imports LorviLin.Common
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Namespace PowerpointToolbox.SlideCheck
Friend Module AlignmentTypeExtension

    ''' <summary>
    ''' Returns the localized label for the side, taken from the SlideCheck context messages, for
    ''' use in user-facing text.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Name(alignmentType As AlignmentType) As String
        Select Case alignmentType
            Case AlignmentType.Top
                Return Language.Messages.PowerPoint.SlideCheck.Context.TopAlignment

            Case AlignmentType.Left
                Return Language.Messages.PowerPoint.SlideCheck.Context.LeftAlignment

            Case AlignmentType.Bottom
                Return Language.Messages.PowerPoint.SlideCheck.Context.BottomAlignment

            Case AlignmentType.Right
                Return Language.Messages.PowerPoint.SlideCheck.Context.RightAlignment

            Case Else
                Throw New InvalidEnumArgumentException("alignmentType")
        End Select
    End Function

    ''' <summary>
    ''' Applying this twice gives back the starting side, for example Left to Right and back to
    ''' Left.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Opposite(alignmentType As AlignmentType) As AlignmentType
        Select Case alignmentType
            Case AlignmentType.Top
                Return AlignmentType.Bottom

            Case AlignmentType.Left
                Return AlignmentType.Right

            Case AlignmentType.Bottom
                Return AlignmentType.Top

            Case AlignmentType.Right
                Return AlignmentType.Left

            Case Else
                Throw New InvalidEnumArgumentException("alignmentType")
        End Select
    End Function

    ''' <summary>
    ''' Hands back a delegate rather than a value, so the side is resolved once and the delegate can
    ''' then be applied to many shapes.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function PositionGetter(alignmentType As AlignmentType) As Func(Of IShapeFromSlide, Single)
        Select Case alignmentType
            Case AlignmentType.Top
                Return Function(shape) shape.Geometry.Top

            Case AlignmentType.Left
                Return Function(shape) shape.Geometry.Left

            Case AlignmentType.Bottom
                Return Function(shape) shape.Geometry.Bottom

            Case AlignmentType.Right
                Return Function(shape) shape.Geometry.Right

            Case Else
                Throw New InvalidEnumArgumentException("alignmentType")
        End Select
    End Function

    ''' <summary>
    ''' Writes the same geometry member that PositionGetter reads for this side, so the two
    ''' delegates work as a pair.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function PositionSetter(alignmentType As AlignmentType) As Action(Of IShapeFromSlide, Single)
        Select Case alignmentType
            Case AlignmentType.Top
                Return Sub(shape, value) shape.Geometry.Top = value

            Case AlignmentType.Left
                Return Sub(shape, value) shape.Geometry.Left = value

            Case AlignmentType.Bottom
                Return Sub(shape, value) shape.Geometry.Bottom = value

            Case AlignmentType.Right
                Return Sub(shape, value) shape.Geometry.Right = value

            Case Else
                Throw New InvalidEnumArgumentException("alignmentType")
        End Select
    End Function

    ''' <summary>
    ''' Gives the extent along the axis on which this side's position is measured: Top and Bottom
    ''' are vertical positions, so they use Height, while Left and Right use Width.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SizeGetter(alignmentType As AlignmentType) As Func(Of IShapeFromSlide, Single)
        Select Case alignmentType
            Case AlignmentType.Top, AlignmentType.Bottom
                Return Function(shape) shape.Geometry.Height

            Case AlignmentType.Left, AlignmentType.Right
                Return Function(shape) shape.Geometry.Width

            Case Else
                Throw New InvalidEnumArgumentException("alignmentType")
        End Select
    End Function

    ''' <summary>
    ''' Uses the same side-to-dimension pairing as SizeGetter, writing Height for Top and Bottom and
    ''' Width for Left and Right.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function SizeSetter(alignmentType As AlignmentType) As Action(Of IShapeFromSlide, Single)
        Select Case alignmentType
            Case AlignmentType.Top, AlignmentType.Bottom
                Return Sub(shape, value) shape.Geometry.Height = value

            Case AlignmentType.Left, AlignmentType.Right
                Return Sub(shape, value) shape.Geometry.Width = value

            Case Else
                Throw New InvalidEnumArgumentException("alignmentType")
        End Select
    End Function

End Module
End Namespace
