' Adapts a Word inline shape to IShapeFormat. Size, crop and aspect-ratio members forward to the
' wrapped shape. The scale setters convert factors into the percentages that inline shapes take.
' Nothing is cached between calls.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.Tools.OfficeWrapper

Public Class WordInlineShapeFormat
    Implements OfficeShape.IShapeFormat

    ''' <summary>
    ''' The inline shape all members act on, fixed at construction.
    ''' </summary>
    Private ReadOnly _shape As MsWord.InlineShape

    Public Sub New(shape As MsWord.InlineShape)
        _shape = shape
    End Sub

    Public Property Height As Single Implements OfficeShape.IShapeFormat.Height
        Get
            ' Height and width go straight through to the inline shape in points.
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
            Return 0 'Not implemented
        End Get
        Set(value As Single)
            'Not implemented
        End Set
    End Property

    Public Property Top As Single Implements OfficeShape.IShapeFormat.Top
        Get
            Return 0 'Not implemented
        End Get
        Set(value As Single)
            'Not implemented
        End Set
    End Property

    Public Property CropTop As Single Implements OfficeShape.IShapeFormat.CropTop
        Get
            ' Crop values are read and written on the inline shape's PictureFormat.
            Return _shape.PictureFormat.CropTop
        End Get
        Set
            _shape.PictureFormat.CropTop = Value
        End Set
    End Property
    Public Property CropLeft As Single Implements OfficeShape.IShapeFormat.CropLeft
        Get
            Return _shape.PictureFormat.CropLeft
        End Get
        Set
            _shape.PictureFormat.CropLeft = Value
        End Set
    End Property
    Public Property CropBottom As Single Implements OfficeShape.IShapeFormat.CropBottom
        Get
            Return _shape.PictureFormat.CropBottom
        End Get
        Set
            _shape.PictureFormat.CropBottom = Value
        End Set
    End Property
    Public Property CropRight As Single Implements OfficeShape.IShapeFormat.CropRight
        Get
            Return _shape.PictureFormat.CropRight
        End Get
        Set
            _shape.PictureFormat.CropRight = Value
        End Set
    End Property

    Public WriteOnly Property ScaleHeight As Single Implements OfficeShape.IShapeFormat.ScaleHeight
        Set(value As Single)
            ' An inline shape takes its scale as a percentage, so the factor is multiplied by 100.
            ' For example, 1 becomes 100 and 0.75 becomes 75.
            _shape.ScaleHeight = value * 100
        End Set
    End Property

    Public WriteOnly Property ScaleWidth As Single Implements OfficeShape.IShapeFormat.ScaleWidth
        Set(value As Single)
            ' Same conversion as ScaleHeight; for example, a factor of 1.2 is written as 120.
            _shape.ScaleWidth = value * 100
        End Set
    End Property

    Public Property LockAspectRatio As Boolean Implements OfficeShape.IShapeFormat.LockAspectRatio
        Get
            ' Only msoTrue counts as locked; the setter writes only msoTrue or msoFalse.
            Return _shape.LockAspectRatio = MsoTriState.msoTrue
        End Get
        Set
            _shape.LockAspectRatio = If(Value, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Set
    End Property
End Class
