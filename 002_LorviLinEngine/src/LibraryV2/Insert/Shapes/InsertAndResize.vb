Imports System.Drawing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.PowerPoint.ShapeManipulation
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Insert.Shapes
Public Module InsertAndResize


    ''' <summary>
    ''' Add a background. Warning: if the image is big, the output PowerPoint file will be big too.
    ''' </summary>
    ''' <param name="shape">The shape that will be filled.</param>
    ''' <param name="imageFile">The image file.</param>
    <Extension> Public Sub SetBackground(shape As Microsoft.Office.Interop.PowerPoint.Shape, imageFile As FileInfo)

        shape.Fill.UserPicture(imageFile.ToStructuredPath().PathAsString)
        ' ExecuteMso acts on the current selection, so the shape must be selected before the crop
        ' command runs.
        shape.Select()
        Engine.PowerPoint.Application.CommandBars.ExecuteMso("PictureFillCrop")
    End Sub
    ''' <summary>
    ''' Add a background. Warning: if the image is big, the output PowerPoint file will be big too.
    ''' </summary>
    ''' <param name="activeSlide">The slide whose background is set.</param>
    ''' <param name="imageFile">The image file.</param>
    <Extension> Public Sub SetBackground(activeSlide As Microsoft.Office.Interop.PowerPoint.Slide, imageFile As FileInfo)

        ' Without a parent presentation the slide size is unknown, so the slide is left unchanged.
        Dim activePres As Presentation = activeSlide.TryGetParentPresentation()
        If activePres Is Nothing Then
            Exit Sub
        End If
        ' The slide must stop following the master background, or the picture set below would not
        ' show on this slide.
        activeSlide.FollowMasterBackground = MsoTriState.msoFalse

        Dim imageStructuredPath As StructuredPath = imageFile.ToStructuredPath()
        Dim imagePath As String = imageStructuredPath.PathAsString
        Dim cropppedImagePath As String = imageStructuredPath.AppendToFileName("cropped").PathAsString


        ' Slide size in points, rounded by CInt; a 16:9 slide of 960 by 540 points gives 960 and
        ' 540.
        Dim width As Integer = CInt(activePres.PageSetup.SlideWidth)
        Dim height As Integer = CInt(activePres.PageSetup.SlideHeight)
        Dim croppedImage = ImagesHelper.CropToMatchRatio(Image.FromFile(imagePath), width, height)
        croppedImage.Save(cropppedImagePath)

        activeSlide.Background.Fill.UserPicture(cropppedImagePath)
    End Sub

    ''' <summary>
    ''' Resize an image given a shape dimensions.
    ''' </summary>
    ''' <param name="backgroundShape">The shape to be resized.</param>
    ''' <param name="activeSlide">The shape to determine the dimension.</param>
    <Extension> Public Sub SendToBackgroundAndResize(backgroundShape As Microsoft.Office.Interop.PowerPoint.Shape, activeSlide As Microsoft.Office.Interop.PowerPoint.Slide)
        ' Covers the slide from its top-left corner, then goes behind every other shape.
        backgroundShape.Left = 0
        backgroundShape.Top = 0
        backgroundShape.Width = activeSlide.CustomLayout.Width
        backgroundShape.Height = activeSlide.CustomLayout.Height
        backgroundShape.SendToBack()
    End Sub

    ''' <summary>
    ''' Resize a shape given another shape dimensions.
    ''' </summary>
    ''' <param name="backgroundShape">The shape to be resized.</param>
    ''' <param name="referenceShape">The shape to determine the dimension.</param>
    <Extension> Public Sub SendToBackgroundAndResize(backgroundShape As Microsoft.Office.Interop.PowerPoint.Shape, referenceShape As Microsoft.Office.Interop.PowerPoint.Shape)
        ShapeSnapshot.ShapeSizeAndPosition _
            .FromShape(referenceShape) _
            .ApplySizeAndPositionTo(backgroundShape)

        ' Targets the slot just below the reference shape; a reference at position 5 puts this
        ' shape at 4.
        backgroundShape.SendBackwardUntil(referenceShape.ZOrderPosition - 1)
    End Sub

End Module
End Namespace
