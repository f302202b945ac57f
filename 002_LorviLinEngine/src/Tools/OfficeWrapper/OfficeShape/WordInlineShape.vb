' Wraps a Word inline shape, one that sits in the text flow, behind the same WordShape contract as
' the floating wrapper. The constructor stores the shape and a WordInlineShapeFormat over it.
' Position and replacement go through the shape's Range instead of an anchor: the page comes from
' Range.Information, and ReplaceWith inserts the new picture into that Range. Crop sizes are
' measured by setting the shape's own scale to 100 and then restoring it, with no duplicate
' involved.
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service
Imports Word = Microsoft.Office.Interop.Word
Imports Office = Microsoft.Office.Core

Namespace Tools.OfficeWrapper.OfficeShape
    ''' <summary>
    ''' Class representing a Word inline shape
    ''' </summary>
    Public Class WordInlineShape
        Inherits WordShape

        Private ReadOnly Property UnderlyingShape As MsWord.InlineShape

        Public Sub New(shape As MsWord.InlineShape)
            _UnderlyingShape = shape
            _ShapeFormat = New WordInlineShapeFormat(shape)
        End Sub

        Public Overrides ReadOnly Property ShapeName As String
            Get
                Return UnderlyingShape.Title
            End Get
        End Property

        ''' <summary>
        ''' Always reports visible, without reading anything from the shape.
        ''' </summary>
        Public Overrides ReadOnly Property Visible As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Recomputed on every read as the page number at the active end of the shape's range.
        ''' </summary>
        Public Overrides ReadOnly Property GroupIndex As Integer
            Get
                Return UnderlyingShape.Range.Information(MsWord.WdInformation.wdActiveEndAdjustedPageNumber)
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

        ''' <summary>
        ''' Matches on an exact WordShapeInfo type and an equal AnchorID, the same rule the floating
        ''' wrapper uses.
        ''' </summary>
        Public Overrides Function SameShapeAs(otherShapeInfo As ShapeInfo) As Boolean
            Return otherShapeInfo.GetType() Is GetType(WordShapeInfo) AndAlso
                UnderlyingShape.AnchorID.Equals(DirectCast(otherShapeInfo, WordShapeInfo).ShapeId)
        End Function

        ''' <summary>
        ''' Does nothing, so copying style onto an inline target leaves its formatting as it was.
        ''' </summary>
        Protected Overrides Sub CopyStyleTo(target As IShape)
        End Sub

        Public Overrides Sub ScrollIntoView(window As MsWord.Window)
            window.ScrollIntoView(UnderlyingShape)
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
        ''' The new picture is embedded into the old shape's Range. Properties are copied while the
        ''' old shape still exists; it is then deleted, so callers must use the returned wrapper.
        ''' </summary>
        Public Overrides Function ReplaceWith(imagePath As String, document As MsWord.Document) As WordShape
            Dim newShape As MsWord.InlineShape = document.InlineShapes.AddPicture(
                imagePath, Type.Missing, True, UnderlyingShape.Range
            )
            Dim newWordShape As WordInlineShape = New WordInlineShape(newShape)
            CopyShapeProperties(Me, newWordShape)
            UnderlyingShape.Delete()
            Return newWordShape
        End Function

        ''' <summary>
        ''' When no side is cropped, the old dimensions come back unchanged, and these may be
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

            ' Inline shapes are measured in place. The current percentage scales are saved, set to
            ' 100 so that Crop.PictureWidth and PictureHeight give the native size, and then
            ' restored.
            With UnderlyingShape
                Dim scaleWidth = .ScaleWidth
                Dim scaleHeight = .ScaleHeight
                .ScaleWidth = 100
                .ScaleHeight = 100
                pictureWidth = .PictureFormat.Crop.PictureWidth
                pictureHeight = .PictureFormat.Crop.PictureHeight
                .ScaleWidth = scaleWidth
                .ScaleHeight = scaleHeight
            End With

            ' Holds the earlier ratios for each axis, or a null tuple when there were none.
            ' CropDimensions is then built in top, left, bottom, right order.
            Dim oldHorizontalRatio As (Left As Single, Right As Single)? = If(oldCropDimensions Is Nothing, CType(Nothing, (Single, Single)?), (oldCropDimensions.Left, oldCropDimensions.Right))
            Dim oldVerticalRatio As (Up As Single, Down As Single)? = If(oldCropDimensions Is Nothing, CType(Nothing, (Single, Single)?), (oldCropDimensions.Top, oldCropDimensions.Bottom))

            With UnderlyingShape.PictureFormat
                Dim newHorizontalCrop As (Left As Single, Right As Single) = VisualServiceCommon.GetNewCropRatio(
                    (.CropLeft, .CropRight), pictureWidth, oldHorizontalRatio
                )
                Dim newVerticalCrop As (Top As Single, Bottom As Single) = VisualServiceCommon.GetNewCropRatio(
                    (.CropTop, .CropBottom), pictureHeight, oldVerticalRatio
                )

                Return New CropDimensions(newVerticalCrop.Top, newHorizontalCrop.Left, newVerticalCrop.Bottom, newHorizontalCrop.Right)
            End With
        End Function
    End Class
End Namespace
