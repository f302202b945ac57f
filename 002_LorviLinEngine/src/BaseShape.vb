Imports System.Drawing
Imports LorviLin.Engine.Tools.OfficeWrapper

''' <summary>
''' Common base for the shape wrappers. CopyShapeProperties relies on each subclass's
''' ShapeFormat and CopyStyleTo.
''' </summary>
Public MustInherit Class BaseShape
    Implements OfficeShape.IShape

    Public MustOverride ReadOnly Property ShapeName As String Implements OfficeShape.IShape.ShapeName
    Public MustOverride ReadOnly Property Visible As Boolean Implements OfficeShape.IShape.Visible
    Public MustOverride ReadOnly Property GroupIndex As Integer Implements OfficeShape.IShape.GroupIndex
    Public MustOverride ReadOnly Property ShapeInfo As PowerBiV2.Model.ShapeInfo Implements OfficeShape.IShape.ShapeInfo
    Public MustOverride Property ShapeFormat As OfficeShape.IShapeFormat Implements OfficeShape.IShape.ShapeFormat
    ''' <summary>
    ''' The shape's tag under a key; Nothing when it has none.
    ''' </summary>
    Default Public MustOverride Property Tags(key As String) As String Implements OfficeShape.IShape.Tags
    ''' <summary>
    ''' Creates a thumbnail of the shape's range
    ''' </summary>
    ''' <returns></returns>
    Public MustOverride Function CreateThumbnail() As String Implements OfficeShape.IShape.CreateThumbnail
    Public MustOverride Sub [Select]() Implements OfficeShape.IShape.Select
    ''' <summary>
    ''' Determines if the other shape info is corresponding to this shape. Note that this does not compare the whole metadata, but rather essential properties.
    ''' </summary>
    ''' <param name="otherShapeInfo">The other shapeInfo to compare to</param>
    ''' <returns>A <see cref="Boolean"/>: true if both represent the same shape, false otherwise</returns>
    Public MustOverride Function SameShapeAs(otherShapeInfo As PowerBiV2.Model.ShapeInfo) As Boolean Implements OfficeShape.IShape.SameShapeAs
    ''' <summary>
    ''' Determines the crop dimensions. This must be called once the shape has been cropped => otherwise the generated thumbnail will be different then the cropped shape
    ''' </summary>
    ''' <param name="oldCropDimensions">May be nothing. This allows to compare to the exising crop dimensions to have the new ones while persisting the old ones</param>
    ''' <returns>The <see cref="PowerBiV2.Model.CropDimensions"/> of the shape</returns>
    Public MustOverride Function GetCropDimensions(oldCropDimensions As PowerBiV2.Model.CropDimensions) As PowerBiV2.Model.CropDimensions Implements OfficeShape.IShape.GetCropDimensions

    ''' <summary>
    ''' Copy the style of this shape to the target
    ''' </summary>
    ''' <param name="target">The target <see cref="OfficeShape.IShape"/></param>
    Protected MustOverride Sub CopyStyleTo(target As OfficeShape.IShape)

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Order matters here. The destination's scale is reset to original size first and then
    ''' screen scaling is applied. Only after that are the source's height, width and position
    ''' written, and style is copied last.
    ''' </summary>
    Public Shared Sub CopyShapeProperties(source As BaseShape, destination As OfficeShape.IShape)

        ResetShapeSize(destination)

        ' The source values are read after the destination reset and before any later change
        ' to the destination.
        Dim shapeWidth = source.ShapeFormat.Width
        Dim shapeHeight = source.ShapeFormat.Height
        Dim top = source.ShapeFormat.Top
        Dim left = source.ShapeFormat.Left

        ' Scaling happens before the explicit size below, so the final height and width
        ' written are the source's values.
        ScaleBitmap(destination)

        destination.ShapeFormat.Height = shapeHeight
        destination.ShapeFormat.Width = shapeWidth

        destination.ShapeFormat.Top = top
        destination.ShapeFormat.Left = left
        source.CopyStyleTo(destination)
    End Sub

#Region "Utils"


    ''' <summary>
    ''' Each factor is the screen scaling ratio divided by scale. Item1 drives width and Item2
    ''' drives height. For example, a ratio of (1.25, 1.25) gives 1.25 with scale 1 and 0.625
    ''' with scale 2. scale must not be 0.
    ''' </summary>
    Public Shared Sub ScaleBitmap(pictureShape As OfficeShape.IShape, Optional scale As Double = 1)
        ' Hot fix scale
        Dim screenRatio = LorviLin.Engine.JstoV2.Helpers.ScreenHelper.GetScreenScalingFromMainWindow()
        Dim scaleHeight = CSng(screenRatio.Item2 / scale)
        Dim scaleWidth = CSng(screenRatio.Item1 / scale)

        pictureShape.ShapeFormat.ScaleHeight = scaleHeight
        pictureShape.ShapeFormat.ScaleWidth = scaleWidth
    End Sub

    ''' <summary>
    ''' A factor of 1 means original size in every wrapper, which becomes 100% for Word inline
    ''' shapes.
    ''' </summary>
    Private Shared Sub ResetShapeSize(shape As OfficeShape.IShape)
        shape.ShapeFormat.ScaleHeight = 1
        shape.ShapeFormat.ScaleWidth = 1
    End Sub

#End Region

End Class
