Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Core

Imports Pic = System.Drawing
Imports System.Drawing.Drawing2D
Imports LorviLin.Common

''' <summary>
''' Draws the slide master's layout thumbnails in a grid framed like a dropdown, with the layout
''' button on top, and inserts the result as one picture into the given slide.
''' </summary>
Public Class LayoutsDropdownPreview
    Private Const MarginTop As Integer = 250
    Private Const MarginLeft As Integer = 20
    Private Const LayoutWidth As Integer = 370
    Private Const LayoutHeight As Integer = 250
    Private Const HorizontalSpacingBetweenLayouts As Integer = 30
    Private Const VerticalSpacingBetweenLayouts As Integer = 150
    Private Const PreviewHeightInSlide As Integer = 260
    Private Const PreviewWidthInSlide As Integer = 270
    Private Const PreviewLeftInSlide As Integer = 40
    Private Const PreviewTopInSlide As Integer = 270

    Private ReadOnly _slide As Microsoft.Office.Interop.PowerPoint.Slide
    Private _previewWidth as Integer
    Private _previewHeight as Integer
    Private _numberOfColumnsInPreview As Integer
    Private _numberOfRowInPreview As Integer
    Private ReadOnly _layoutsImages As List(Of Pic.Image)

    Public Sub New(slide As Microsoft.Office.Interop.PowerPoint.Slide)
        _slide = slide
        ' Images are fetched once here because the grid size and the drawing loop both depend on
        ' their count.
        _layoutsImages = GetLayoutsImages()
        Dim numberOfLayouts = _layoutsImages.Count
        PreviewSizing(numberOfLayouts)
    End Sub

    ''' <summary>
    ''' set the number of columns and rows in the preview, and the width and height of the preview accordingly
    ''' </summary>
    ''' <param name="numberOfLayouts"></param>
    ''' <remarks></remarks>
    Private Sub PreviewSizing(numberOfLayouts As Integer)
        ' Columns are the rounded square root of the layout count, capped at 6; rows equal
        ' columns, capped at 5. Example: 10 layouts give Sqrt 3.16, so 3 columns, 3 rows, width
        ' 3*400+20+30 = 1250, height 3*400+250 = 1450.
        _numberOfColumnsInPreview = Math.Min(CInt(Math.Sqrt(numberOfLayouts)),6)
        _numberOfRowInPreview = Math.Min(_numberOfColumnsInPreview,5)
        ' Each cell is a 400 px step: 370 for the layout width plus 30 of spacing.
        _previewWidth = _numberOfColumnsInPreview * 400 + MarginLeft + HorizontalSpacingBetweenLayouts
        _previewHeight = _numberOfRowInPreview * 400 + 250
    End Sub

    ''' <summary>
    ''' create a preview of the layouts of the master and display it
    ''' </summary>
    ''' <remarks>to be used in the layouts method of the toc viewer</remarks>
    Friend Sub CreateLayoutDropdown()
        Dim blankBitmap As Pic.Bitmap = New Pic.Bitmap(_previewWidth, _previewHeight)
        Dim previewLeft = MarginLeft
        ' Images start at y 250, below the outline's top edge at 120; names start 280 lower, at
        ' 530.
        Dim previewTop = 250
        Dim textTop = 530

        Using g As Pic.Graphics = Pic.Graphics.FromImage(blankBitmap)

            ' Background, outline and button are drawn first so the thumbnails and names land on
            ' top of them.
            CreateLayoutEmptyDropdDown(g)
            Dim numberOfLayouts = _layoutsImages.Count
            For count As Integer = 1 To numberOfLayouts
                Dim customLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout
                ' CustomLayouts is 1-based, hence count here and count - 1 for the image list.
                customLayout = Engine.PowerPoint.Application.ActiveWindow.Presentation.SlideMaster.CustomLayouts(count)
                DrawDropdownLayoutnames(g, previewLeft, textTop, customLayout)
                DrawLayoutImage(_layoutsImages(count - 1), g, previewLeft, previewTop)
                previewLeft += 400
                ' After every _numberOfColumnsInPreview cells, wrap to the left margin and move
                ' down one 400 px row. With zero layouts the loop never runs, so Mod by a zero
                ' column count is not reached.
                If count Mod _numberOfColumnsInPreview = 0 Then
                    previewLeft = MarginLeft
                    previewTop += 400
                    textTop += 400
                End If
            Next
            ' Left and top only place the picture until InsertPreviw overwrites its size and
            ' position.
            InsertPreviw(blankBitmap, MarginLeft, 400)
        End Using
    End Sub

    ''' <summary>
    ''' create an empty preview
    ''' </summary>
    ''' <param name="bitmapGraphics"></param>
    ''' <remarks></remarks>
    Private Sub CreateLayoutEmptyDropdDown(bitmapGraphics As Pic.Graphics)
        DrawDropdownBackground(bitmapGraphics)
        DrawDropdownOutline(bitmapGraphics)
        DrawLayoutButton(bitmapGraphics)
    End Sub

    ''' <summary>
    ''' put the layout button in its place
    ''' </summary>
    ''' <param name="bitmapGraphics"></param>
    ''' <remarks></remarks>
    Private Shared Sub DrawLayoutButton(bitmapGraphics As Pic.Graphics)
        ' The button image is read from the resource folder on every call and drawn at (0, 10),
        ' over the white background.
        Dim layoutButtonPath As String = IO.Path.Combine(Common.Config.FileSystem.ResourceFolder, "LayoutButton.png")
        Dim layoutButtonImage As Pic.Image = Pic.Image.FromFile(layoutButtonPath)
        Dim buttonPosition As New Pic.PointF(0, 10)
        bitmapGraphics.DrawImage(layoutButtonImage, buttonPosition)
    End Sub

    ''' <summary>
    ''' put the preview in the toc slide
    ''' </summary>
    ''' <param name="blankBitmap"></param>
    ''' <remarks></remarks>
    Private Sub InsertPreviw(blankBitmap As Pic.Bitmap, left As Integer, top As Integer)

        ' AddPicture takes a file path, so the bitmap goes through a temporary PNG that exists
        ' only inside this Using block.
        Using tempFile As New Common.FileIO.TemporaryFile(".png")
            Dim imagePath As String = tempFile.Path
            blankBitmap.Save(imagePath)
            Dim pictureInSlide As Microsoft.Office.Interop.PowerPoint.Shape
            ' LinkToFile is false and SaveWithDocument is true, so the picture is embedded and the
            ' temporary file can go; -1 keeps the native size before the fixed size below is
            ' applied.
            pictureInSlide = _slide.Shapes.AddPicture(imagePath, MsoTriState.msoFalse, MsoTriState.msoTrue, left, top, -1, -1)
            pictureInSlide.Height = PreviewHeightInSlide
            pictureInSlide.Width = PreviewWidthInSlide
            pictureInSlide.Left = PreviewLeftInSlide
            pictureInSlide.Top = PreviewTopInSlide
        End Using

    End Sub

    ''' <summary>
    ''' draw the layout image on each layout preview
    ''' </summary>
    ''' <param name="layoutImage"></param>
    ''' <param name="bitmapGraphics"></param>
    ''' <param name="left"></param>
    ''' <param name="top"></param>
    ''' <remarks></remarks>
    Private Shared Sub DrawLayoutImage(layoutImage As Pic.Image, bitmapGraphics As Pic.Graphics, left As Integer, top As Integer)
        Dim position As New Pic.PointF(left, top)
        bitmapGraphics.DrawImage(layoutImage, position)
        Using pen As New Pic.Pen(Pic.Color.Black)
            ' The frame uses the image's own size, not LayoutWidth and LayoutHeight.
            bitmapGraphics.DrawRectangle(pen, left, top, layoutImage.Width, layoutImage.Height)
        End Using
    End Sub

    ''' <summary>
    ''' put the layout name in every preview
    ''' </summary>
    ''' <param name="bitmapGraphics"></param>
    ''' <param name="left"></param>
    ''' <param name="top2"></param>
    ''' <param name="customLayout"></param>
    ''' <remarks></remarks>
    Private Shared Sub DrawDropdownLayoutnames(bitmapGraphics As Pic.Graphics, left As Integer, top2 As Integer, customLayout As Microsoft.Office.Interop.PowerPoint.CustomLayout)
        Using brushFill As New Pic.SolidBrush(Pic.Color.Black)
            ' The text box is as wide as a layout (370), so each name is centred under its
            ' thumbnail.
            Dim rectangleToDraw As New Pic.Rectangle(left, top2, LayoutWidth, 400)
            Dim textFormat As New Pic.StringFormat
            textFormat.Alignment = Pic.StringAlignment.Center
            bitmapGraphics.DrawString(customLayout.Name, New Pic.Font("Arial", 25), brushFill, rectangleToDraw, textFormat)
        End Using
    End Sub

    ''' <summary>
    ''' draw the outline of the dropdown
    ''' </summary>
    ''' <param name="bitmapGraphics"></param>
    ''' <remarks></remarks>
    Private Sub DrawDropdownOutline(bitmapGraphics As Pic.Graphics)
        ' The outline is four straight edges inset 50 px from each corner, joined by quarter arcs;
        ' the bottom and right edges sit on the bitmap's last row and column.
        Dim bottom As Integer = _previewHeight - 50
        Dim rightBottom As Integer = _previewHeight
        Dim right As Integer = _previewWidth - 50
        Dim rightTop As Integer = _previewWidth - 0
        Dim leftTop As New Pic.Point(50, 120)
        Dim rightBottomPoint As New Pic.Point(right, 120)
        Dim rightTopPoint As New Pic.Point(rightTop, 170)

        Dim rightBottomPoint2 As New Pic.Point(rightTop, bottom)
        Dim leftBottomPoint2 As New Pic.Point(right, rightBottom)
        Dim leftBottomPoint As New Pic.Point(50, _previewHeight)
        Dim leftTopPoint As New Pic.Point(0, bottom)
        Dim rightPoint As New Pic.Point(0, 170)

        ' These points are the top-left corners of each arc's 100 by 100 bounding box. Example:
        ' center is (0, 120), so the arc starting at 180 runs from (0, 170) up to (50, 120),
        ' joining the left and top edges.
        Dim center As New Pic.Point(leftTop.X - 50, rightPoint.Y - 50)
        Dim center2 As New Pic.Point(rightBottomPoint.X - 50, rightTopPoint.Y - 50)
        Dim center3 As New Pic.Point(leftBottomPoint2.X - 50, rightBottomPoint2.Y - 50)
        Dim center4 As New Pic.Point(leftBottomPoint.X - 50, leftTopPoint.Y - 50)

        Using pen As New Pic.Pen(Pic.Color.Black, 2)
            DrawLineBetween(leftTop, rightBottomPoint, bitmapGraphics, pen)
            DrawLineBetween(rightTopPoint, rightBottomPoint2, bitmapGraphics, pen)
            DrawLineBetween(leftBottomPoint2, leftBottomPoint, bitmapGraphics, pen)
            DrawLineBetween(leftTopPoint, rightPoint, bitmapGraphics, pen)
            DrawOneFourthOfCircleAround(center, 100, 180, bitmapGraphics, pen)
            DrawOneFourthOfCircleAround(center2, 100, 270, bitmapGraphics, pen)
            DrawOneFourthOfCircleAround(center3, 100, 360, bitmapGraphics, pen)
            DrawOneFourthOfCircleAround(center4, 100, 90, bitmapGraphics, pen)
        End Using

    End Sub

    ''' <summary>
    ''' drawing a line between two points
    ''' </summary>
    ''' <param name="from"></param>
    ''' <param name="to"></param>
    ''' <param name="bitmapGraphics"></param>
    ''' <param name="pen"></param>
    ''' <remarks></remarks>
    Private Shared Sub DrawLineBetween(from As Pic.Point, [to] As Pic.Point, bitmapGraphics As Pic.Graphics, pen As Pic.Pen)
        bitmapGraphics.DrawLine(pen, from.X, from.Y, [to].X, [to].Y)
    End Sub

    ''' <summary>
    ''' drawing one fourth of a circle, it will round the corner
    ''' </summary>
    ''' <param name="center">center of the circle</param>
    ''' <param name="radius">radius of the circle</param>
    ''' <param name="startAngle">the angle of the start of the arc (rounding corner)</param>
    ''' <param name="bitmapGraphics"></param>
    ''' <param name="pen"></param>
    ''' <remarks></remarks>
    Private Shared Sub DrawOneFourthOfCircleAround(center As Pic.Point, radius As Integer, startAngle As Single, bitmapGraphics As Pic.Graphics, pen As Pic.Pen)
        ' radius is used as the bounding box width and height, so the drawn arc's actual radius is
        ' half of it, 50 for 100.
        bitmapGraphics.DrawArc(pen, center.X, center.Y, radius, radius, startAngle, 90)
    End Sub

    ''' <summary>
    ''' draw the background of the preview
    ''' </summary>
    ''' <param name="bitmapGraphics"></param>
    ''' <remarks></remarks>
    Private Sub DrawDropdownBackground(bitmapGraphics As Pic.Graphics)
        Using brushFill As New Pic.SolidBrush(Pic.Color.White)
            ' A new Bitmap starts transparent, so the whole surface is filled white first.
            Dim rectangleToDraw As New Pic.Rectangle(0, 0, _previewWidth, _previewHeight)
            bitmapGraphics.FillRectangle(brushFill, rectangleToDraw)
        End Using
    End Sub

    ''' <summary>
    ''' return the images of all the layout in order to create the layout preview
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLayoutsImages() As List(Of Pic.Image)
        Dim pres = _slide.TryGetParentPresentation()
        Dim availableLayouts As List(Of Microsoft.Office.Interop.PowerPoint.CustomLayout)
        availableLayouts = pres.LayoutsList(True)
        
        ' Each layout is turned into a LayoutModel and looked up again in the presentation; the
        ' resulting list has one entry per available layout, and an entry can be Nothing when no
        ' match is found.
        Dim customLayoutsToKeep As List(Of Microsoft.Office.Interop.PowerPoint.CustomLayout) = 
            availableLayouts.Select(Function(layout) New PowerPoint.SlideConverter.Models.LayoutModel(layout)) _
                .ToList() _
                .Select(Function(layout) layout.FindCustomLayoutOrNothing(pres)) _
                .ToList()
        Return ToolsPpt.Thumbnails.GetLayoutsImages(pres, customLayoutsToKeep, 100)
    End Function
End Class
