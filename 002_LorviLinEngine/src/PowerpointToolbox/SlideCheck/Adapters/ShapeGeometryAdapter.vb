' Gives read and write access to a PowerPoint shape's position, size, rotation and aspect-ratio
' lock. Top, Left, Width, Height, Rotation and LockAspectRatio each read their COM property once
' through Dispatch and cache it in a nullable field. Setters update the cache first and then write
' the shape. Bottom and Right are derived from the cached edges and sizes, so they also trigger
' and reuse those reads. Rectangle is the exception: it reads all four COM properties fresh on
' every call and never fills the caches.
Imports System.Drawing
Imports LorviLin.Engine.PowerPoint.SlideCheck.Adapters.PotentiallyInvalidComObject

Namespace PowerpointToolbox.SlideCheck.Adapters
    Friend Class ShapeGeometryAdapter
        Inherits PotentiallyInvalidShapeWrapper
        Implements IShapeGeometryAdapter

        Public Sub New(shape As Microsoft.Office.Interop.PowerPoint.Shape)
            MyBase.New(shape)

        End Sub

        ReadOnly Property Rectangle As RectangleF Implements IShapeGeometryAdapter.Rectangle
            Get
                ' Builds the bounds directly from the shape, bypassing the cached fields.
                Return Dispatch(Function()
                                    Dim bounds = New RectangleF(Shape.Left, Shape.Top, Shape.Width, Shape.Height)
                                    Return bounds
                                End Function)
            End Get
        End Property

        Private _top As Single?

        Property Top As Single Implements IShapeGeometryAdapter.Top
            Get
                ' Once cached, this value is not re-read, so changes made to the shape outside
                ' this adapter are not reflected.
                If Not _top.HasValue Then _top = Dispatch(Function() Shape.Top)
                Return _top.Value
            End Get
            Set(value As Single)
                _top = value
                Dispatch(Sub() Shape.Top = value)
            End Set
        End Property

        Property Bottom As Single Implements IShapeGeometryAdapter.Bottom
            Get
                Return Top + Height
            End Get
            Set(value As Single)
                ' Keeps the height and moves the shape instead. For example, with Height 50,
                ' setting Bottom to 200 sets Top to 150.
                Top = value - Height
            End Set
        End Property

        Private _width As Single?

        Property Width As Single Implements IShapeGeometryAdapter.Width
            Get
                If Not _width.HasValue Then _width = Dispatch(Function() Shape.Width)
                Return _width.Value
            End Get
            Set(value As Single)
                _width = value
                Dispatch(Sub() Shape.Width = value)
            End Set
        End Property

        Private _height As Single?

        Property Height As Single Implements IShapeGeometryAdapter.Height
            Get
                If Not _height.HasValue Then _height = Dispatch(Function() Shape.Height)
                Return _height.Value
            End Get
            Set(value As Single)
                _height = value
                Dispatch(Sub() Shape.Height = value)
            End Set
        End Property

        Private _left As Single?

        Property Left As Single Implements IShapeGeometryAdapter.Left
            Get
                If Not _left.HasValue Then _left = Dispatch(Function() Shape.Left)
                Return _left.Value
            End Get
            Set(value As Single)
                _left = value
                Dispatch(Sub() Shape.Left = value)
            End Set
        End Property

        Property Right As Single Implements IShapeGeometryAdapter.Right
            Get
                Return Left + Width
            End Get
            Set(value As Single)
                ' Moves the shape horizontally and keeps its width. For example, with Width 80,
                ' setting Right to 300 sets Left to 220.
                Left = value - Width
            End Set
        End Property

        Private _rotation As Single?

        ReadOnly Property Rotation As Single Implements IShapeGeometryAdapter.Rotation
            Get
                If Not _rotation.HasValue Then _rotation = Dispatch(AddressOf TryGetRotation)
                Return _rotation.Value
            End Get
        End Property

        ''' <summary>
        ''' Any exception thrown while reading Rotation is swallowed and yields 0. Because the
        ''' Rotation getter caches this result, that 0 is then kept as if it had been read from the
        ''' shape.
        ''' </summary>
        Private Function TryGetRotation() As Single
            Try
                Return Shape.Rotation
            Catch
                Return 0
            End Try
        End Function

        Private _lockAspectRatio As Boolean?

        Property LockAspectRatio As Boolean Implements IShapeGeometryAdapter.LockAspectRatio
            Get
                ' A tri-state other than msoFalse maps to True, so both msoTrue and a mixed state
                ' read as locked.
                If Not _lockAspectRatio.HasValue Then _lockAspectRatio = Dispatch(Function() Shape.LockAspectRatio) <> Microsoft.Office.Core.MsoTriState.msoFalse
                Return _lockAspectRatio.Value
            End Get
            Set(value As Boolean)
                _lockAspectRatio = value
                Dispatch(Sub() Shape.LockAspectRatio = value)
            End Set
        End Property

    End Class
End Namespace
