' Wraps a floating Word interop shape behind the WordShape contract, exposing its title,
' visibility, page, identity, crop data, style copying and image replacement. The constructor
' stores the shape and a WordFloatingShapeFormat over it, and all other members work on that
' stored shape. Identity rests on AnchorID alone: ShapeInfo packs it into a WordShapeInfo, and
' SameShapeAs compares against it. ReplaceWith inserts a new picture, returns a new wrapper and
' deletes the old shape, so callers must carry on with the returned object.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service
Imports Word = Microsoft.Office.Interop.Word
Imports Office = Microsoft.Office.Core

Namespace Tools.OfficeWrapper.OfficeShape
    ''' <summary>
    ''' Class representing a Word floating shape
    ''' </summary>
    Public Class WordFloatingShape
        Inherits WordShape

        ''' <summary>
        ''' The floating interop shape behind this wrapper. It is set once in the constructor and
        ''' read through the target wrapper in CopyStyleTo.
        ''' </summary>
        Private ReadOnly Property UnderlyingShape As MsWord.Shape

        Public Sub New(shape As MsWord.Shape)
            _UnderlyingShape = shape
            _ShapeFormat = New WordFloatingShapeFormat(shape)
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

        Public Overrides Sub ScrollIntoView(window As MsWord.Window)
            window.ScrollIntoView(UnderlyingShape)
        End Sub

        ''' <summary>
        ''' Computed on every read as the page number at the active end of the shape's anchor range.
        ''' </summary>
        Public Overrides ReadOnly Property GroupIndex As Integer
            Get
                Return UnderlyingShape.Anchor.Information(MsWord.WdInformation.wdActiveEndAdjustedPageNumber)
            End Get
        End Property

        Public Overrides ReadOnly Property ShapeInfo As ShapeInfo
            Get
                Return New WordShapeInfo() With {.ShapeId = UnderlyingShape.AnchorID}
            End Get
        End Property

        Public Overrides Property ShapeFormat As IShapeFormat

        Public Overrides Sub [Select]()
            UnderlyingShape.Select()
        End Sub

        Protected Overrides Property AlternativeText As String
            Get
                Return UnderlyingShape.AlternativeText
            End Get
            Set
                UnderlyingShape.AlternativeText = value
            End Set
        End Property

        ''' <summary>
        ''' Requires a runtime type of exactly WordShapeInfo and an equal AnchorID. The inline
        ''' wrapper builds the same info type from its AnchorID, so the anchor id alone decides a
        ''' match.
        ''' </summary>
        Public Overrides Function SameShapeAs(otherShapeInfo As ShapeInfo) As Boolean
            Return otherShapeInfo.GetType() Is GetType(WordShapeInfo) AndAlso
                UnderlyingShape.AnchorID.Equals(DirectCast(otherShapeInfo, WordShapeInfo).ShapeId)
        End Function

        ''' <summary>
        ''' When no side is cropped, the old dimensions come back unchanged. Otherwise a temporary
        ''' duplicate is scaled to 100% of its original size to read the native picture size, and
        ''' then deleted, so the real shape is never resized.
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

            Dim duplicatedShape As MsWord.Shape = UnderlyingShape.Duplicate()
            duplicatedShape.ScaleWidth(1, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoScaleFrom.msoScaleFromTopLeft)
            duplicatedShape.ScaleHeight(1, Microsoft.Office.Core.MsoTriState.msoTrue, Microsoft.Office.Core.MsoScaleFrom.msoScaleFromTopLeft)
            pictureWidth = duplicatedShape.PictureFormat.Crop.PictureWidth
            pictureHeight = duplicatedShape.PictureFormat.Crop.PictureHeight
            duplicatedShape.Delete()
            duplicatedShape = Nothing

            ' Holds the earlier ratios for each axis, or a null tuple when there were none. They
            ' are passed to GetNewCropRatio together with the current crop and the native size of
            ' that axis.
            Dim oldHorizontalRatio As (Left As Single, Right As Single)? = If(oldCropDimensions Is Nothing, CType(Nothing, (Single, Single)?), (oldCropDimensions.Left, oldCropDimensions.Right))
            Dim oldVerticalRatio As (Up As Single, Down As Single)? = If(oldCropDimensions Is Nothing, CType(Nothing, (Single, Single)?), (oldCropDimensions.Top, oldCropDimensions.Bottom))

            With UnderlyingShape.PictureFormat
                Dim newHorizontalCrop As (Left As Single, Right As Single) = VisualServiceCommon.GetNewCropRatio(
                    (.CropLeft, .CropRight), pictureWidth, oldHorizontalRatio
                )
                Dim newVerticalCrop As (Top As Single, Bottom As Single) = VisualServiceCommon.GetNewCropRatio(
                    (.CropTop, .CropBottom), pictureHeight, oldVerticalRatio
                )

                ' The result is built in top, left, bottom, right order.
                Return New CropDimensions(newVerticalCrop.Top, newHorizontalCrop.Left, newVerticalCrop.Bottom, newHorizontalCrop.Right)
            End With
        End Function

        ''' <summary>
        ''' Apply transfers what PickUp captured. The wrap settings are then copied field by field,
        ''' so the target gets the same wrap side, type, distances and overlap rule as the source.
        ''' </summary>
        Protected Overrides Sub CopyStyleTo(target As IShape)
            Dim targetWordShape As WordFloatingShape = DirectCast(target, WordFloatingShape)

            UnderlyingShape.PickUp()
            targetWordShape.UnderlyingShape.Apply()
            ' WrapFormat is fetched once from the target, and each assignment through it changes
            ' the target shape.
            Dim targetWrapFormat As MsWord.WrapFormat = targetWordShape.UnderlyingShape.WrapFormat
            targetWrapFormat.Side = UnderlyingShape.WrapFormat.Side
            targetWrapFormat.Type = UnderlyingShape.WrapFormat.Type
            targetWrapFormat.DistanceTop = UnderlyingShape.WrapFormat.DistanceTop
            targetWrapFormat.DistanceRight = UnderlyingShape.WrapFormat.DistanceRight
            targetWrapFormat.DistanceBottom = UnderlyingShape.WrapFormat.DistanceBottom
            targetWrapFormat.DistanceLeft = UnderlyingShape.WrapFormat.DistanceLeft
            targetWrapFormat.AllowOverlap = UnderlyingShape.WrapFormat.AllowOverlap
        End Sub

        ''' <summary>
        ''' The picture is embedded (SaveWithDocument True, LinkToFile left missing) at the old
        ''' shape's left, top, width and height, on the same anchor. Properties are copied while Me
        ''' still wraps a live shape, and only then is the old shape deleted.
        ''' </summary>
        Public Overrides Function ReplaceWith(imagePath As String, document As MsWord.Document) As WordShape
            Dim newShape As MsWord.Shape = document.Shapes.AddPicture(
                imagePath, Type.Missing, True, UnderlyingShape.Left, UnderlyingShape.Top, UnderlyingShape.Width, UnderlyingShape.Height, UnderlyingShape.Anchor
            )
            Dim newWordShape As WordFloatingShape = New WordFloatingShape(newShape)
            CopyShapeProperties(Me, newWordShape)
            UnderlyingShape.Delete()
            Return newWordShape
        End Function
    End Class
End Namespace
