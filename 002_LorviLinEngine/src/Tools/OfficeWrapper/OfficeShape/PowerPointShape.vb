' Wraps a PowerPoint interop shape behind the BaseShape contract, so shared code can name, tag,
' select, thumbnail, compare, crop and restyle it without calling interop itself. The constructor
' stores three things: the interop shape, the slide index that GroupIndex reports, and a
' PowerPointShapeFormat built from the same shape. Every other member reads or drives that one
' stored shape. A shape's identity is the pair of shape Id and slide id: ShapeInfo hands it out
' and SameShapeAs checks against it. Crop figures come from the picture's native size and are
' passed to VisualServiceCommon.GetNewCropRatio.
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service
Imports Office = Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Common.Helpers

Namespace Tools.OfficeWrapper.OfficeShape
    ''' <summary>
    ''' Class representing a PowerPoint Shape
    ''' </summary>
    Partial Public Class PowerPointShape
        Inherits BaseShape

        ''' <summary>
        ''' The interop shape every member reads or changes; it is Friend so that CopyStyleTo can
        ''' reach the target wrapper's shape.
        ''' </summary>
        Friend ReadOnly Property UnderlyingShape As MsPowerPoint.Shape

        ''' <summary>
        ''' slideIndex is stored as given and never recomputed, so GroupIndex keeps this value for
        ''' the wrapper's lifetime.
        ''' </summary>
        Public Sub New(shape As MsPowerPoint.Shape, slideIndex As Integer)
            UnderlyingShape = shape
            _GroupIndex = slideIndex
            _ShapeFormat = New PowerPointShapeFormat(shape)
        End Sub
        Public Overrides ReadOnly Property ShapeName As String
            Get
                Return UnderlyingShape.Title
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As Boolean
            Get
                Return UnderlyingShape.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
            End Get
        End Property

        Public Overrides ReadOnly Property GroupIndex As Integer

        Public Overrides ReadOnly Property ShapeInfo As ShapeInfo
            Get
                Return New PowerPointShapeInfo() With {
                        .ShapeId = UnderlyingShape.Id,
                        .SlideId = UnderlyingShape.SlideId()
                    }
            End Get
        End Property

        Public Overrides Property ShapeFormat As IShapeFormat

        ''' <summary>
        ''' Reading a key the shape lacks returns Nothing without indexing the interop Tags
        ''' collection. Writing always goes through Tags.Add with the key and value.
        ''' </summary>
        Default Public Overrides Property Tags(key As String) As String
            Get
                Return If(HasTag(key), UnderlyingShape.Tags(key), Nothing)
            End Get
            Set(value As String)
                UnderlyingShape.Tags.Add(key, value)
            End Set
        End Property

        ''' <summary>
        ''' Exports the shape as a PNG into a temporary file, reads the bytes back and returns them
        ''' as a base64 data URI whose MIME type is looked up from the PNG extension.
        ''' </summary>
        Public Overrides Function CreateThumbnail() As String
            Dim temporaryFile = New Common.FileIO.TemporaryFile()
            UnderlyingShape.Export(temporaryFile.Path, MsPowerPoint.PpShapeFormat.ppShapeFormatPNG, 0, 0, MsPowerPoint.PpExportMode.ppScaleXY)
            Dim bytes() As Byte = IO.File.ReadAllBytes(temporaryFile.Path)
            Return $"data:{MimeTypesHelper.GetMimeType(CommonExtensions.Png)};base64,{Convert.ToBase64String(bytes)}"
        End Function

        Public Overrides Sub [Select]()
            UnderlyingShape.Select(Microsoft.Office.Core.MsoTriState.msoTrue)
        End Sub

        ''' <summary>
        ''' Matches only when the other info's runtime type is exactly PowerPointShapeInfo (a
        ''' subclass fails the GetType test) and both the shape Id and the slide id are equal.
        ''' </summary>
        Public Overrides Function SameShapeAs(otherShapeInfo As ShapeInfo) As Boolean
            Return otherShapeInfo.GetType() Is GetType(PowerPointShapeInfo) AndAlso
                UnderlyingShape.Id.Equals(DirectCast(otherShapeInfo, PowerPointShapeInfo).ShapeId) AndAlso
                UnderlyingShape.SlideId().Equals(DirectCast(otherShapeInfo, PowerPointShapeInfo).SlideId)
        End Function

        ''' <summary>
        ''' When no side is cropped, the old dimensions are returned untouched, and these may be
        ''' Nothing.
        ''' </summary>
        Public Overrides Function GetCropDimensions(oldCropDimensions As CropDimensions) As CropDimensions
            With UnderlyingShape.PictureFormat
                If .CropLeft.CompareTo(0F) = 0 AndAlso .CropRight.CompareTo(0F) = 0 AndAlso
                   .CropTop.CompareTo(0F) = 0 AndAlso .CropBottom.CompareTo(0F) = 0 Then
                    Return oldCropDimensions
                End If
            End With

            Dim pictureWidth As Single
            Dim pictureHeight As Single

            ' A duplicate is rescaled to 100% of its original size so that Crop.PictureWidth and
            ' PictureHeight give the native picture size. Measuring a copy and then deleting it
            ' leaves the real shape's size unchanged.
            Dim duplicatedShape As MsPowerPoint.ShapeRange = UnderlyingShape.Duplicate()
            duplicatedShape.ScaleWidth(1, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoScaleFrom.msoScaleFromTopLeft)
            duplicatedShape.ScaleHeight(1, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoScaleFrom.msoScaleFromTopLeft)
            pictureWidth = duplicatedShape.PictureFormat.Crop.PictureWidth
            pictureHeight = duplicatedShape.PictureFormat.Crop.PictureHeight
            duplicatedShape.Delete()
            duplicatedShape = Nothing

            ' An absent old value becomes a null tuple, so GetNewCropRatio receives no earlier
            ' ratios when there were none.
            Dim oldHorizontalRatio As (Left As Single, Right As Single)? = If(oldCropDimensions Is Nothing, CType(Nothing, (Single, Single)?), (oldCropDimensions.Left, oldCropDimensions.Right))
            Dim oldVerticalRatio As (Up As Single, Down As Single)? = If(oldCropDimensions Is Nothing, CType(Nothing, (Single, Single)?), (oldCropDimensions.Top, oldCropDimensions.Bottom))

            With UnderlyingShape.PictureFormat
                Dim newHorizontalCrop As (Left As Single, Right As Single) = VisualServiceCommon.GetNewCropRatio(
                    (.CropLeft, .CropRight), pictureWidth, oldHorizontalRatio
                )
                Dim newVerticalCrop As (Top As Single, Bottom As Single) = VisualServiceCommon.GetNewCropRatio(
                    (.CropTop, .CropBottom), pictureHeight, oldVerticalRatio
                )

                ' CropDimensions takes top, left, bottom and right in that order, so the results
                ' of the two axes are interleaved here.
                Return New CropDimensions(newVerticalCrop.Top, newHorizontalCrop.Left, newVerticalCrop.Bottom, newHorizontalCrop.Right)
            End With
        End Function

        ''' <summary>
        ''' PickUp captures the source's formatting, and then SaferApplyFormat is called on the
        ''' target's shape. DirectCast throws InvalidCastException when the target is not a
        ''' PowerPointShape.
        ''' </summary>
        Protected Overrides Sub CopyStyleTo(target As IShape)
            Dim targetPptShape As PowerPointShape = DirectCast(target, PowerPointShape)

            UnderlyingShape.PickUp()

            targetPptShape.UnderlyingShape.SaferApplyFormat()
        End Sub

        Private Function HasTag(key As String) As Boolean
            Return UnderlyingShape.Tags.HasTag(key)
        End Function
    End Class
End Namespace
