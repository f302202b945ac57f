Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Tools.ThumbnailCreation
''' <summary>
''' This class provides method to ensure images are not too heavy-weighted (in memory).
''' Reducing the size of an image contained in a pptx file makes the file head down accross network.
''' Thumbnails are relative to a smaller size so it avoids to charge to memory an image with big dimensions and render it smallly
''' </summary>
''' <remarks></remarks>
Class ImageResizer

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' This method resize an image using the mode in parameter.
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="mode"></param>
    ''' <param name="width"></param>
    ''' <param name="height"></param>
    ''' <param name="fillColor"></param>
    ''' <returns></returns>
    ''' <remarks>This method is usually used before converting to Base64 String. 
    ''' It is recommended to store following base64 images as thumbnailsm so it's not heavy on disk storage
    ''' </remarks>
    Friend Shared Function ResizeImage(image As Image, mode As SizingMode, width As Integer, Optional height As Integer? = Nothing, Optional fillColor As Color = Nothing) As Image

        ' Bounded takes only a width. Stretch needs a height. Fixed pads to width x height when a
        ' height is given, and otherwise scales to the width.
        Select Case mode
            Case SizingMode.Bounded
                ' Bounded only shrinks: wider images are scaled to the width with their ratio
                ' kept, and narrower ones come back unchanged.
                If height.HasValue Then
                    Throw New NotImplementedException($"Resize mode {SizingMode.Bounded} does not support height constraints")
                End If

                Return FitImageToMaxWidth(image, width)

            Case SizingMode.Stretch
                If Not height.HasValue Then
                    Throw New NotImplementedException($"Resize mode {mode} is not supported with non specified height")
                End If

                Return StretchImageToDimensions(image, width, height.Value)

            Case SizingMode.Fixed
                If Not height.HasValue Then
                    ' With no height, the aspect ratio sets the height.
                    Return FitImageToWidth(image, width)
                End If

                Return FitImageToDimensions(image, width, height.Value, fillColor)
            Case Else
                Throw New NotImplementedException($"Resize mode {mode} is not supported")
        End Select

    End Function

    ''' <summary>
    ''' This method allows to resize an image to certain dimensions. 
    ''' Input image is adjusted to fit in a bounding rectangle of size (desiredWidth,desiredHeight). 
    ''' Maintains image aspect ratio while resizing the image to fit into a given size
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="desiredWidth"></param>
    ''' <param name="desiredHeigth"></param>
    ''' <param name="fillColor"></param>
    ''' <remarks>
    ''' Source: StackOverFlow: http://stackoverflow.com/a/3968374
    ''' </remarks>
    Friend Shared Function FitImageToDimensions(image As Image,
                                  desiredWidth As Integer,
                                  desiredHeigth As Integer,
                                  Optional fillColor As Color = Nothing) As Image

        Dim initialWidth As Int32 = image.Width
        Dim initialHeigth As Int32 = image.Height


        ' The result always has exactly the requested size; any space the picture does not cover
        ' is padding.
        Dim result As Image = GetNewStandardResolutionImage(desiredWidth, desiredHeigth)


        Using graphic As Graphics = Graphics.FromImage(result)
            ' An omitted Color argument arrives as Color.Empty, so by default the padding is
            ' transparent.
            If fillColor.IsEmpty Then
                fillColor = Color.Transparent
            End If

            'Set high quality rendering options
            graphic.InterpolationMode = InterpolationMode.HighQualityBicubic
            graphic.SmoothingMode = SmoothingMode.HighQuality
            graphic.PixelOffsetMode = PixelOffsetMode.HighQuality
            graphic.CompositingQuality = CompositingQuality.HighQuality

            Dim x As Double = CDbl(desiredWidth) / initialWidth
            Dim y As Double = CDbl(desiredHeigth) / CDbl(initialHeigth)

            ' The smaller factor makes both sides fit. Example: 400x200 into 120x100 gives x 0.3
            ' and y 0.5, so the picture is 120x60.
            Dim multiplyFactor As Double = If(x < y, x, y)

            Dim heigth As Int32 = Convert.ToInt32(initialHeigth * multiplyFactor)
            Dim width As Int32 = Convert.ToInt32(initialWidth * multiplyFactor)

            ' Centres the picture. In the example x0 is 0 and y0 is 20. Convert.ToInt32 rounds
            ' halves to even, so odd leftovers lose half a pixel.
            Dim x0 As Int32 = Convert.ToInt32((desiredWidth - (initialWidth * multiplyFactor)) / 2.0)
            Dim y0 As Int32 = Convert.ToInt32((desiredHeigth - (initialHeigth * multiplyFactor)) / 2.0)

            ' Clears first so the padding around the picture takes the fill colour.
            graphic.Clear(fillColor)
            graphic.DrawImage(image, x0, y0, width, heigth)

            Return result
        End Using

    End Function

    ''' <summary>
    ''' Allows to strecth an image fitting a given rectangle of dimensions (desiredwidth,desiredHeigth)
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="desiredWidth"></param>
    ''' <param name="desiredHeigth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function StretchImageToDimensions(
                                  image As Image,
                                  desiredWidth As Integer,
                                  desiredHeigth As Integer) As Image

        ' The aspect ratio is not kept, and the default rendering settings apply.
        Dim result As Image = GetNewStandardResolutionImage(desiredWidth, desiredHeigth)


        Using graphic As Graphics = Graphics.FromImage(result)
            graphic.DrawImage(image, 0, 0, desiredWidth, desiredHeigth)
            Return result
        End Using

    End Function

    ''' <summary>
    ''' This method resize an image to a given width 
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="desiredWidth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function PadAndFitImageByWidth(
                                  image As Image,
                                  paddedWidth As Integer,
                                  paddedHeight As Integer,
                                  desiredWidth As Integer,
                                  Optional fillColor As Color = Nothing) As Image

        Dim initialWidth As Int32 = image.Width
        Dim initialHeigth As Int32 = image.Height

        If fillColor.IsEmpty Then
            fillColor = Color.Transparent
        End If

        ' The factor comes from the padded width, not the picture width. Example: padded 200x150
        ' to width 100 gives x 0.5 and a 100x75 result.
        Dim x As Double = CDbl(desiredWidth) / paddedWidth
        Dim desiredHeigth As Integer = Convert.ToInt32(paddedHeight * x)

        Dim result As Image = GetNewStandardResolutionImage(desiredWidth, desiredHeigth)

        Using graphic As Graphics = Graphics.FromImage(result)

            'Set high quality rendering options
            graphic.InterpolationMode = InterpolationMode.HighQualityBicubic
            graphic.SmoothingMode = SmoothingMode.HighQuality
            graphic.PixelOffsetMode = PixelOffsetMode.HighQuality
            graphic.CompositingQuality = CompositingQuality.HighQuality

            Dim heigth As Int32 = Convert.ToInt32(initialHeigth * x)
            Dim width As Int32 = Convert.ToInt32(initialWidth * x)

            ' The picture is left-aligned and centred vertically within the padded height. A
            ' 200x100 picture in the example becomes 100x50 with y0 (50 * 0.5) / 2 = 12.5, which
            ' rounds to 12.
            Dim y0 As Int32 = Convert.ToInt32(((paddedHeight - initialHeigth) * x) / 2.0)

            graphic.Clear(fillColor)
            graphic.DrawImage(image, 0, y0, width, heigth)

            Return result
        End Using

    End Function

    ''' <summary>
    ''' This method resize an image to a given width 
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="desiredWidth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function FitImageToWidth(
                                  image As Image,
                                  desiredWidth As Integer) As Image

        ' The ratio can exceed 1, so narrower pictures are enlarged.
        Dim ratio As Double = CDbl(desiredWidth) / CDbl(image.Width)

        Return GetScaledImage(image, ratio)

    End Function

    ''' <summary>
    ''' this methods resizes an image fitting it to a given width.
    ''' The resize process is done only if image width is higher than a given width (mamWidth)
    ''' </summary>
    ''' <param name="image"></param>
    ''' <param name="maxWidth">image width upperbound</param>
    ''' <returns></returns>
    ''' <remarks>This method is usually used before converting to Base64 String. 
    ''' It is recommended to store following base64 images as thumbnailsm so it's not heavy on disk storage
    ''' </remarks>
    Friend Shared Function FitImageToMaxWidth(image As Image, maxWidth As Integer) As Image
        ' A picture exactly maxWidth wide is still redrawn. A narrower one is returned as the same
        ' instance, not a copy.
        If (image.Width >= maxWidth) Then
            Return FitImageToWidth(image, maxWidth)
        End If

        Return image
    End Function

    ''' <summary>
    ''' This resizes an image by scaling it
    ''' </summary>
    ''' <param name="image">Initial image</param>
    ''' <param name="scaling">A value in ]0-1]</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetScaledImage(image As Image, scaling As Double) As Image
        ' Math.Round rounds halves to even. The floor of 1 keeps the size valid, since a Bitmap
        ' cannot have a zero dimension.
        Dim width As Integer = CInt(Math.Max(Math.Round(image.Width * scaling, 0), 1))
        Dim heigth As Integer = CInt(Math.Max(Math.Round(image.Height * scaling, 0), 1))

        Dim result As Image = GetNewStandardResolutionImage(width, heigth)

        Using graphic As Graphics = Graphics.FromImage(result)
            ' Favours speed over quality, unlike the padded fits above.
            graphic.SmoothingMode = SmoothingMode.HighSpeed
            graphic.DrawImage(image, 0, 0, width, heigth)
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Resize the image checking if new dimensions comply with a maximum dimensions (adapting them respecting aspect ratio)
    ''' </summary>
    ''' <param name="image">Initial image to be resized</param>
    ''' <param name="maxWidth">Image new maximum width</param>
    ''' <param name="maxHeight">Image new maximum height</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetResizedImageComplyingToMaximalDimensions(image As Image, maxWidth As Integer, maxHeight As Integer) As Image

        ' The width bound is tried first. If the height it yields is still too tall, the height
        ' bound decides instead. Example: 800x600 with max 400x400 gives 400x300.
        If image.Width > maxWidth Then

            Dim newHeigth As Integer = GetNewHeight(image, maxWidth)

            If (newHeigth <= maxHeight) Then
                Return GetResizedImage(image, maxWidth, newHeigth)
            End If

        End If

        If (image.Height > maxHeight) Then
            ' Example: 400x900 with max 400x400 gives 400 * 400 / 900 = 177.8, which rounds to
            ' 178, so the result is 178x400.
            Dim newWidth As Integer = GetNewWidth(image, maxHeight)

            Return GetResizedImage(image, newWidth, maxHeight)
        End If

        ' Even within bounds, a new 96 dpi copy is returned.
        Return GetResizedImage(image, image.Width, image.Height)
    End Function

    ''' <summary>
    ''' This method resizes an image simply fitting it to a new width and heigth
    ''' </summary>
    ''' <param name="image">Initial image to be resized</param>
    ''' <param name="width">image new width</param>
    ''' <param name="height">image new height</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetResizedImage(image As Image, width As Integer, height As Integer) As Image

        Dim result As Image = GetNewStandardResolutionImage(width, height)

        Using graphic As Graphics = Graphics.FromImage(result)
            graphic.SmoothingMode = SmoothingMode.HighSpeed
            graphic.DrawImage(image, 0, 0, result.Width, result.Height)
        End Using

        Return result
    End Function
#End Region

#Region "PRIVATE METHODS"

    ''' <summary>
    ''' Get new height of an image given new width
    ''' </summary>
    ''' <param name="image">Initial image to be resized</param>
    ''' <param name="desiredWidth">new image width</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetNewHeight(image As Image, desiredWidth As Integer) As Integer
        ' The / operator divides in floating point, so CInt rounds rather than truncates. A result
        ' of 0 is raised to 1 to keep the Bitmap size valid.
        Dim newHeight As Integer = CInt(image.Height * desiredWidth / image.Width)

        If newHeight = 0 Then
            newHeight = 1
        End If

        Return newHeight
    End Function

    ''' <summary>
    ''' Get new width of an image given new height
    ''' </summary>
    ''' <param name="image">Initial image to be resized</param>
    ''' <param name="desiredHeight">new image height</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetNewWidth(image As Image, desiredHeight As Integer) As Integer
        ' Same rounding and minimum of 1 as GetNewHeight.
        Dim newWidth As Integer = CInt(image.Width * desiredHeight / image.Height)
        If newWidth = 0 Then
            newWidth = 1
        End If

        Return newWidth
    End Function

    ''' <summary>
    ''' Get a new Image of standard resolution.
    ''' Standard resolution is 96 dpis (Useful is the image need to be printed in case of Excel-like image)
    ''' </summary>
    ''' <param name="width"></param>
    ''' <param name="height"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetNewStandardResolutionImage(width As Integer, height As Integer) As Image
        Dim bitmap As New Bitmap(width, height)

        ' Every output is 96 dpi whatever the source resolution. The drawing calls pass explicit
        ' pixel sizes, so the source dpi does not change the drawn size.
        bitmap.SetResolution(96, 96)

        Return bitmap
    End Function

#End Region

End Class
End Namespace
