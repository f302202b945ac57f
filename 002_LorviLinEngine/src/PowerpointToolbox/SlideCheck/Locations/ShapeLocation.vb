Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Locations
    ''' <summary>
    ''' One shape of a slide, or one sub-shape (of a group or a table) with its parent.
    ''' </summary>
    Public Class ShapeLocation
        Implements IShapeLocation

        Private ReadOnly _slideLocation As SlideLocation
        Private ReadOnly _parent As IShapeFromSlide

        Public Sub New(shape As IShapeFromSlide, slideLocation As SlideLocation, parent As IShapeFromSlide)
            Me.Shape = shape
            _slideLocation = slideLocation
            _parent = parent
        End Sub

        Public ReadOnly Property Shape As IShapeFromSlide Implements IShapeLocation.Shape

        ''' <summary>
        ''' A table cell's text is placed from its table's corner; other shapes have no offset.
        ''' </summary>
        Public ReadOnly Property ParentOffset As (Top As Single, Left As Single) Implements IShapeLocation.ParentOffset
            Get
                If _parent Is Nothing OrElse Not _parent.IsTableShape Then Return (0, 0)
                Return (_parent.Geometry.Top, _parent.Geometry.Left)
            End Get
        End Property

        Public ReadOnly Property ShapeID As String Implements IShapeLocation.ShapeID
            Get
                Return Shape.ID.ToString()
            End Get
        End Property

        Public ReadOnly Property Presentation As IPresentationAdapter Implements ILocation.Presentation
            Get
                Return _slideLocation.Presentation
            End Get
        End Property

        Public ReadOnly Property Slide As ISlideAdapter Implements ILocation.Slide
            Get
                Return _slideLocation.Slide
            End Get
        End Property

        Public ReadOnly Property Rectangle As Tools.Powerpoint.RectangleWithRotation Implements ILocation.Rectangle
            Get
                Return New Tools.Powerpoint.RectangleWithRotation(Shape.Geometry.Rotation, Shape.Geometry.Rectangle)
            End Get
        End Property

        Public Sub Focus() Implements ILocation.Focus
            _slideLocation.Focus()
        End Sub
    End Class
End Namespace
