' Adapts a floating Word shape to IShapeFormat, so code written against that interface can resize,
' move, crop and scale it the same way it handles PowerPoint shapes. Each member forwards straight
' to the wrapped COM shape with no caching. Reads therefore always show its current state, and
' writes take effect immediately.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper

Public Class WordFloatingShapeFormat
    Implements OfficeShape.IShapeFormat

    ''' <summary>
    ''' The floating Word shape that every member reads or writes. It is assigned only in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _shape As MsWord.Shape

    Public Sub New(shape As MsWord.Shape)
        _shape = shape
    End Sub

    Public Property Height As Single Implements OfficeShape.IShapeFormat.Height
        Get
            ' Height, width and positions are passed through unchanged in Word's point units.
            Return _shape.Height
        End Get
        Set
            _shape.Height = Value
        End Set
    End Property
    Public Property Width As Single Implements OfficeShape.IShapeFormat.Width
        Get
            Return _shape.Width
        End Get
        Set
            _shape.Width = Value
        End Set
    End Property

    Public Property Left As Single Implements OfficeShape.IShapeFormat.Left
        Get
            Return _shape.Left
        End Get
        Set(value As Single)
            _shape.Left = value
        End Set
    End Property

    Public Property Top As Single Implements OfficeShape.IShapeFormat.Top
        Get
            Return _shape.Top
        End Get
        Set(value As Single)
            _shape.Top = value
        End Set
    End Property

    ''' <summary>
    ''' See : https://msdn.microsoft.com/en-us/library/office/ff745014.aspx
    ''' </summary>
    Public Property CropTop As Single Implements OfficeShape.IShapeFormat.CropTop
        Get
            ' Cropping goes through the shape's PictureFormat; the setter writes the value back
            ' there directly.
            Return _shape.PictureFormat.CropTop
        End Get
        Set
            _shape.PictureFormat.CropTop = Value
        End Set
    End Property

    ''' <summary>
    ''' See : https://msdn.microsoft.com/en-us/library/office/ff745014.aspx
    ''' </summary>
    Public Property CropLeft As Single Implements OfficeShape.IShapeFormat.CropLeft
        Get
            Return _shape.PictureFormat.CropLeft
        End Get
        Set
            _shape.PictureFormat.CropLeft = Value
        End Set
    End Property

    ''' <summary>
    ''' See : https://msdn.microsoft.com/en-us/library/office/ff745014.aspx
    ''' </summary>
    Public Property CropBottom As Single Implements OfficeShape.IShapeFormat.CropBottom
        Get
            Return _shape.PictureFormat.CropBottom
        End Get
        Set
            _shape.PictureFormat.CropBottom = Value
        End Set
    End Property

    ''' <summary>
    ''' See : https://msdn.microsoft.com/en-us/library/office/ff745014.aspx
    ''' </summary>
    Public Property CropRight As Single Implements OfficeShape.IShapeFormat.CropRight
        Get
            Return _shape.PictureFormat.CropRight
        End Get
        Set(value As Single)
            _shape.PictureFormat.CropRight = value
        End Set
    End Property

    Public WriteOnly Property ScaleHeight As Single Implements OfficeShape.IShapeFormat.ScaleHeight
        Set(value As Single)
            ' With True, the factor applies to the shape's original size, anchored at the top-left
            ' corner. For example, 1.25 on an original height of 80 points yields 100 points, and
            ' 1 restores the original.
            _shape.ScaleHeight(value, True.ToMsoTriState, MsoScaleFrom.msoScaleFromTopLeft)
        End Set
    End Property

    Public WriteOnly Property ScaleWidth As Single Implements OfficeShape.IShapeFormat.ScaleWidth
        Set(value As Single)
            ' Uses the same semantics as ScaleHeight, applied to width. For example, 0.5 on an
            ' original width of 240 points yields 120 points.
            _shape.ScaleWidth(value, True.ToMsoTriState, MsoScaleFrom.msoScaleFromTopLeft)
        End Set
    End Property

    Public Property LockAspectRatio As Boolean Implements OfficeShape.IShapeFormat.LockAspectRatio
        Get
            ' Reads True only for msoTrue; any other tri-state value gives False.
            Return _shape.LockAspectRatio = MsoTriState.msoTrue
        End Get
        Set
            ' Maps the Boolean to exactly msoTrue or msoFalse.
            _shape.LockAspectRatio = If(Value, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Set
    End Property
End Class
