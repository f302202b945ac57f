' Pairs a rectangle with a rotation angle in degrees, and exposes its edges and size by forwarding
' to the stored RectangleF. The constructor can first replace the given rectangle with one
' computed from the rotation that shares its centre.
Namespace Tools.Powerpoint
    Public Structure RectangleWithRotation
        Sub New(rotation As Double, rectangle As RectangleF, Optional retrieveInscribedRectangle As Boolean = False)
            If retrieveInscribedRectangle Then rectangle = GetInscribedRectangle(rectangle, rotation)

            _Rotation = rotation
            _Rectangle = rectangle
        End Sub
        Public ReadOnly Property Rectangle As RectangleF
        Public ReadOnly Property Rotation As Double

        Public ReadOnly Property Left As Single
            Get
                Return Rectangle.Left
            End Get
        End Property

        Public ReadOnly Property Top As Single
            Get
                Return Rectangle.Top
            End Get
        End Property
        Public ReadOnly Property Right As Single
            Get
                Return Rectangle.Right
            End Get
        End Property
        Public ReadOnly Property Bottom As Single
            Get
                Return Rectangle.Bottom
            End Get
        End Property

        Public ReadOnly Property Width As Single
            Get
                Return Rectangle.Width
            End Get
        End Property


        Public ReadOnly Property Height As Single
            Get
                Return Rectangle.Height
            End Get
        End Property
        Private Shared Function GetInscribedRectangle(rectangle As RectangleF, rotationInDegrees As Double) As RectangleF
            ' Convert rotation from degrees to radians
            Dim rotationInRadians = -Math.PI * rotationInDegrees / 180
            ' Height of the computed rectangle, (H·|cos θ| − W·|sin θ|) / cos 2θ. Negating the
            ' angle above changes nothing here, because only absolute values of sin, cos and tan
            ' and the even function cos 2θ are used.
            Dim x = (rectangle.Height * Math.Abs(Math.Cos(rotationInRadians)) - rectangle.Width * Math.Abs(Math.Sin(rotationInRadians))) / Math.Cos(2 * rotationInRadians)
            ' Calculate the width and height of the inscribed rectangle
            Dim inscribedWidth As Double = rectangle.Width / Math.Abs(Math.Cos(rotationInRadians)) - x * Math.Abs(Math.Tan(rotationInRadians))
            Dim inscribedHeight As Double = x
            ' Left and top shift by half the size change, so the result keeps the original centre.
            ' At rotation 0, cos is 1 and sin and tan are 0, so the height stays H, the width
            ' stays W, and the rectangle comes back unchanged.
            Dim rotatedRectangle As Double = rectangle.Left - (inscribedWidth - rectangle.Width) / 2
            Dim rotatedRectangle2 As Double = rectangle.Top - (inscribedHeight - rectangle.Height) / 2
            Return New RectangleF(CSng(rotatedRectangle), CSng(rotatedRectangle2), CSng(inscribedWidth), CSng(inscribedHeight))
        End Function
    End Structure
End Namespace
