' Puts a held bitmap on PowerPoint slides as a picture shape tagged with a Power BI link.
' UpdateShape replaces an existing shape. It inserts the bitmap, carries over the old shape's crop
' ratios, size and position, deletes the old shape, and then gives the copy its z-order slot and
' name. InsertScaledBitmap adds a new picture scaled by the main window's screen scaling. Every
' insertion first fills empty auto-shape placeholders on the slide with a non-breaking space, so
' they are not empty while AddPicture runs. It clears them again afterwards.
Imports System.Drawing.Imaging
Imports LorviLin.Common.Logging
Imports LorviLin.Common.FileIO
Imports LorviLin.Engine.Jsto.Helpers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.PowerBi.Exceptions

Namespace PowerBi.Service

    Friend Class ShapeService
        Implements IShapeService

        ''' <summary>
        ''' These are shared by every insertion made through this instance; each inserted picture
        ''' gets the same image and the same tag string.
        ''' </summary>
        Private ReadOnly _bitmap As Bitmap
        Private ReadOnly _tags As String
        Private ReadOnly _shapeTagService As IShapeTagService

        Public Sub New(bitmap As Bitmap, tags As String, shapeTagService As IShapeTagService)
            _bitmap = bitmap
            _tags = tags
            _shapeTagService = shapeTagService
        End Sub

        ''' <summary>
        ''' Returns the id of the replacement shape, and throws ShapeNotFoundException when no shape
        ''' on the slide has shapeId. The copy is inserted before the original is deleted, so the
        ''' original's crop, size, z-order and name can still be read; the undo entry opened first
        ''' lets the replacement be undone as one step.
        ''' </summary>
        Public Function UpdateShape(presentation As MsPowerPoint.Presentation, slideId As Integer, shapeId As Integer) As Integer Implements IShapeService.UpdateShape
            Engine.PowerPoint.Application.StartNewUndoEntry()
            Dim slide = presentation.Slides.FindBySlideID(slideId)
            Dim originalShape = slide.Shapes.ToList().Find(Function(sh) sh.Id = shapeId)
            If originalShape Is Nothing Then Throw New ShapeNotFoundException()
            ' The pixel width and height are only a starting size, because CopyShapeProperties
            ' resets the copy to its native size and then sets the original's dimensions.
            Dim copy = InsertBitmap(slide, _bitmap.Width, _bitmap.Height)
            CopyShapeProperties(originalShape, copy)
            OverwriteShape(slide, originalShape, copy)
            Return copy.Id
        End Function

        ''' <summary>
        ''' A height of -1 lets AddPicture take the picture's own height, and width and height are
        ''' then changed by ScaleBitmap.
        ''' </summary>
        Public Function InsertScaledBitmap(slide As MsPowerPoint.Slide, width As Single, Optional height As Single = -1, Optional top As Single = 0, Optional left As Single = 0) As MsPowerPoint.Shape Implements IShapeService.InsertScaledBitmap
            Dim copy = InsertBitmap(slide, width, height, top, left)
            ScaleBitmap(copy)
            Return copy
        End Function

        Private Function InsertBitmap(slide As MsPowerPoint.Slide, width As Single, Optional height As Single = -1, Optional top As Single = 0, Optional left As Single = 0) As MsPowerPoint.Shape
            ' AddPicture is called with LinkToFile false and SaveWithDocument true, so the picture
            ' is embedded and the temporary file can be removed when the Using block ends.
            Using file As New TemporaryFile(".bmp")
                _bitmap.Save(file.Path, ImageFormat.Png)
                ' The Finally block clears the placeholder filler even when AddPicture or tagging
                ' throws.
                Dim emptyPlaceholders = ProtectEmptyPlaceholders(slide)
                Try
                    Dim shape = slide.Shapes.AddPicture(file.Path, MsoTriState.msoFalse, MsoTriState.msoTrue, left, top, width, height)
                    _shapeTagService.AddPowerBiLinkTag(shape, _tags)
                    Return shape
                Finally
                    UnprotectEmptyPlaceholders(emptyPlaceholders)
                End Try
            End Using
        End Function

        ''' <summary>
        ''' Scaling is relative to the picture's original size, so repeated calls do not compound;
        ''' Item1 of the scaling tuple is used for width and Item2 for height.
        ''' </summary>
        Private Sub ScaleBitmap(pictureShape As MsPowerPoint.Shape)
            Dim screenScale = ScreenHelper.GetScreenScalingFromMainWindow()
            Dim screenHeightScale As Single = CSng(screenScale.Item2)
            Dim screenWidthScale As Single = CSng(screenScale.Item1)
            pictureShape.ScaleHeight(screenHeightScale, True.ToMsoTriState(), MsoScaleFrom.msoScaleFromTopLeft)
            pictureShape.ScaleWidth(screenWidthScale, True.ToMsoTriState(), MsoScaleFrom.msoScaleFromTopLeft)
        End Sub

        ''' <summary>
        ''' Crops are moved across as fractions of each shape's uncropped native size. For example,
        ''' a left crop of 20 on an original 200 wide gives 0.1, and on a copy 400 wide that becomes
        ''' a crop of 40. The original's width, height, left and top are read before GetCropRatio,
        ''' because that call resets the original's size and crop. The final assignments override
        ''' the scaling done just before.
        ''' </summary>
        Private Sub CopyShapeProperties(original As MsPowerPoint.Shape, copy As MsPowerPoint.Shape)
            ResetShapeSize(copy)
            Dim width = original.Width
            Dim height = original.Height
            Dim left = original.Left
            Dim top = original.Top
            Dim cropRatio = GetCropRatio(original)
            Dim copyWidth = copy.Width
            Dim copyHeight = copy.Height
            copy.PictureFormat.CropTop = cropRatio.Item3 * copyHeight
            copy.PictureFormat.CropLeft = cropRatio.Item1 * copyWidth
            copy.PictureFormat.CropRight = cropRatio.Item2 * copyWidth
            copy.PictureFormat.CropBottom = cropRatio.Item4 * copyHeight
            ScaleBitmap(copy)
            copy.Height = height
            copy.Width = width
            copy.Left = left
            copy.Top = top
        End Sub

        ''' <summary>
        ''' This has a side effect: it leaves the shape at native size with every crop set to zero,
        ''' which is acceptable only because UpdateShape deletes the original afterwards. The tuple
        ''' order is left, right, top, bottom.
        ''' </summary>
        Private Function GetCropRatio(shape As MsPowerPoint.Shape) As (Single, Single, Single, Single)
            ResetShapeSize(shape)
            Dim left = shape.PictureFormat.CropLeft
            Dim right = shape.PictureFormat.CropRight
            Dim top = shape.PictureFormat.CropTop
            Dim bottom = shape.PictureFormat.CropBottom
            shape.PictureFormat.CropLeft = 0
            shape.PictureFormat.CropRight = 0
            shape.PictureFormat.CropTop = 0
            shape.PictureFormat.CropBottom = 0
            Dim leftRatio As Single = left / shape.Width
            Dim rightRatio As Single = right / shape.Width
            Dim topRatio As Single = top / shape.Height
            Dim bottomRatio As Single = bottom / shape.Height
            Return (leftRatio, rightRatio, topRatio, bottomRatio)
        End Function

        ''' <summary>
        ''' A scale of 1 relative to the original size returns the shape to its native picture size.
        ''' </summary>
        Private Sub ResetShapeSize(shape As MsPowerPoint.Shape)
            shape.ScaleHeight(1, True.ToMsoTriState(), MsoScaleFrom.msoScaleFromTopLeft)
            shape.ScaleWidth(1, True.ToMsoTriState(), MsoScaleFrom.msoScaleFromTopLeft)
        End Sub

        ''' <summary>
        ''' The z-order position and name must be read before the delete, since the original cannot
        ''' be used after Delete; the name falls back to "Unnamed Shape" through SaferSetName.
        ''' </summary>
        Private Sub OverwriteShape(slide As MsPowerPoint.Slide, original As MsPowerPoint.Shape, copy As MsPowerPoint.Shape)
            Dim position = original.ZOrderPosition
            Dim name = original.Name
            DeleteShape(slide, original)
            SetShapeZOrderPosition(copy, position)
            copy.SaferSetName(name, "Unnamed Shape")
        End Sub

        ''' <summary>
        ''' When a placeholder is deleted, a new placeholder may appear on the slide. It is found as
        ''' the one id not present before, and it is moved to just below the deleted shape's
        ''' position. SingleOrDefault throws if more than one new id appears.
        ''' </summary>
        Private Sub DeleteShape(slide As MsPowerPoint.Slide, shape As MsPowerPoint.Shape)
            If shape.Type = MsoShapeType.msoPlaceholder Then
                Dim position = shape.ZOrderPosition
                Dim placeholderIds = GetPlaceholderIds(slide)
                shape.Delete()
                Dim newPlaceholder = GetNewPlaceholder(slide, placeholderIds)
                If newPlaceholder IsNot Nothing Then SetShapeZOrderPosition(newPlaceholder, position - 1)
            Else
                shape.Delete()
            End If
        End Sub

        Private Function GetPlaceholderIds(slide As MsPowerPoint.Slide) As IEnumerable(Of Integer)
            Return slide.PlaceholderList().[Select](Function(p) p.Id).ToList()
        End Function

        Private Function GetNewPlaceholder(slide As MsPowerPoint.Slide, oldPlaceholderIds As IEnumerable(Of Integer)) As MsPowerPoint.Shape
            Return slide.PlaceholderList().SingleOrDefault(Function(p) Not oldPlaceholderIds.Contains(p.Id))
        End Function

        ''' <summary>
        ''' The shape is moved one step at a time until its ZOrderPosition equals the target, going
        ''' backward first and then forward.
        ''' </summary>
        Private Sub SetShapeZOrderPosition(shape As MsPowerPoint.Shape, position As Integer)
            With shape
                While .ZOrderPosition > position
                    .ZOrder(MsoZOrderCmd.msoSendBackward)
                End While
                While .ZOrderPosition < position
                    .ZOrder(MsoZOrderCmd.msoBringForward)
                End While
            End With
        End Sub

        ''' <summary>
        ''' Only placeholders that hold an auto-shape and have a text frame with no text are filled,
        ''' using ChrW(&amp;HA0). If an exception occurs, it is logged and the shapes filled so far
        ''' are still returned, so they still get cleared later.
        ''' </summary>
        Private Function ProtectEmptyPlaceholders(slide As MsPowerPoint.Slide) As List(Of MsPowerPoint.Shape)
            Dim protectedShapes = New List(Of MsPowerPoint.Shape)
            Try
                For Each shape In slide.PlaceholderList().Where(Function(slideShape) slideShape.PlaceholderFormat.ContainedType = MsoShapeType.msoAutoShape).Where(Function(slideShape) slideShape.HasTextFrame = MsoTriState.msoTrue AndAlso slideShape.TextFrame2.HasText = MsoTriState.msoFalse)
                    shape.TextFrame2.TextRange.Text = ChrW(&HA0)
                    protectedShapes.Add(shape)
                Next
            Catch ex As Exception
                Log.Fatal($"Error while getting list of empty placeholders.\n{ex.Message}", Nothing)
            End Try
            Return protectedShapes
        End Function

        ''' <summary>
        ''' DeleteText empties each placeholder again, so it looks as it did before the insertion.
        ''' </summary>
        Private Sub UnprotectEmptyPlaceholders(protectedShapes As List(Of MsPowerPoint.Shape))
            For Each protectedShape In protectedShapes
                protectedShape.TextFrame2.DeleteText()
            Next
        End Sub

    End Class
End Namespace
