' Inserts bitmaps as pictures on PowerPoint slides and replaces existing pictures with new
' bitmaps. Every insertion writes the bitmap to a temporary PNG and adds it with AddPicture.
' Around that call, empty text placeholders are given a non-breaking space and emptied again
' afterwards, so none is empty while the picture is added. Replacement finds the old shape by
' slide ID and shape ID in the attached window's presentation and inserts the new picture. It then
' copies the old shape's properties, deletes the old shape, and gives the new one its z-order
' position and name.
Imports ShapeNotFoundException = LorviLin.Engine.PowerBi.Exceptions.ShapeNotFoundException
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Newtonsoft.Json.Linq
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports LorviLin.Engine.PowerBiV2.Helpers
Imports LorviLin.Engine.PowerBiV2.Model
Imports LorviLin.Engine.PowerBiV2.Service
Imports LorviLin.Engine.PowerBiV2.Service.Interface
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeShape
Imports Shape = Microsoft.Office.Interop.PowerPoint.Shape
Imports Slide = Microsoft.Office.Interop.PowerPoint.Slide
Imports DocumentWindow = Microsoft.Office.Interop.PowerPoint.DocumentWindow

Namespace PowerBiV2.Service.PowerPoint
    Friend Class ShapeService
        Implements IShapeService


        Private ReadOnly _attachedWindow As DocumentWindow


        Public Sub New(activeWindow As DocumentWindow)
            _attachedWindow = activeWindow
        End Sub


        Public Function InsertScaledBitmap(targetInfo As Object, bitmap As Bitmap, scale As Double) As IShape _
            Implements IShapeService.InsertScaledBitmap
            Dim targetSlide = DirectCast(targetInfo, Slide)
            ' A width and height of -1 make AddPicture use the image's own size; the result is
            ' then scaled by the zoom factor.
            Dim shape = InsertBitmap(targetSlide, bitmap, New RectangleF(0, 0, -1, -1))
            BaseShape.ScaleBitmap(shape, scale)
            Return shape
        End Function

        Public Function ReplaceBitmap(shapeInfo As ShapeInfo, bitmap As Bitmap) As IShape _
            Implements IShapeService.ReplaceBitmap
            Dim position = GetSlideAndShape(shapeInfo)
            ' Unlike insertion, the replacement starts at the bitmap's pixel size before the old
            ' shape's properties are copied onto it.
            Dim newShape = InsertBitmap(position.Item1, bitmap, New RectangleF(0, 0, bitmap.Width, bitmap.Height))
            BaseShape.CopyShapeProperties(position.Item2, newShape)

            ' The old shape is removed only after its properties have been copied to the new one.
            OverwriteShape(position.Item1, position.Item2.UnderlyingShape, newShape.UnderlyingShape)
            Return newShape
        End Function

        Private Shared Function InsertBitmap(slide As Slide, bitmap As Bitmap, rect As RectangleF) As PowerPointShape
            ' The temporary file must exist while AddPicture reads it and is removed when the
            ' Using block ends.
            Using tempFile As New TemporaryFile(".png")
                bitmap.Save(tempFile.Path, ImageFormat.Png)
                Dim protectedPlaceheolders = ProtectEmptyPlaceholders(slide)
                Try
                    ' LinkToFile is false and SaveWithDocument is true, so the picture is embedded
                    ' and does not depend on the temporary file.
                    Dim newPicture = slide.Shapes.AddPicture(tempFile.Path, Microsoft.Office.Core.MsoTriState.msoFalse,
                                                             Microsoft.Office.Core.MsoTriState.msoTrue, rect.Left, rect.Top, rect.Width,
                                                             rect.Height)
                    Return New PowerPointShape(newPicture, slide.SlideIndex)
                Finally
                    UnprotectEmptyPlaceholders(protectedPlaceheolders)
                End Try
            End Using
        End Function

        Private Shared Function ProtectEmptyPlaceholders(slide As Slide) As List(Of Shape)
            Dim protectedShapes As New List(Of Shape)
            ' A failure is only logged. Placeholders filled before it stay in the returned list,
            ' so they are still emptied afterwards.
            Try
                Dim placeholders = slide.PlaceholderList() _
                    .Where(Function(slideShape) slideShape.PlaceholderFormat.ContainedType = Microsoft.Office.Core.MsoShapeType.msoAutoShape) _
                    .Where(Function(slideShape) slideShape.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue AndAlso
                                                slideShape.TextFrame2.HasText = Microsoft.Office.Core.MsoTriState.msoFalse)
                For Each placeholderShape As Shape In placeholders
                    ' ChrW(160) is a non-breaking space, enough to make the placeholder hold text.
                    placeholderShape.TextFrame2.TextRange.Text = ChrW(160)
                    protectedShapes.Add(placeholderShape)
                Next
            Catch ex As Exception
                Log.Fatal($"Error while getting list of empty placeholders.\n{ex.Message}")
            End Try

            Return protectedShapes
        End Function

        Private Shared Sub UnprotectEmptyPlaceholders(protectedShapes As List(Of Shape))
            For Each protectedShape As Shape In protectedShapes
                protectedShape.TextFrame2.DeleteText()
            Next
        End Sub

        Private Function GetSlideWithId(slideId As Integer, window As DocumentWindow) As Slide
            ' FindBySlideID returns Nothing for an unknown ID, which becomes
            ' SlideNotFoundException.
            Dim result As Slide = window.Presentation.Slides.FindBySlideID(slideId)
            If result Is Nothing Then
                Throw New SlideNotFoundException
            Else
                Return result
            End If
        End Function

        Public Function GetShape(shapeInfo As ShapeInfo) As IShape Implements IShapeService.GetShape
            Dim psi = DirectCast(shapeInfo, PowerPointShapeInfo)
            Dim slide = GetSlideWithId(psi.SlideId, _attachedWindow)
            ' Shape IDs are matched on the slide found by ID; if no shape matches,
            ' ShapeNotFoundException follows.
            Dim shape = slide.Shapes.ToList().
                SingleOrDefault(Function(s) s.Id = psi.ShapeId)

            If shape Is Nothing Then
                Throw New ShapeNotFoundException
            End If

            Return New PowerPointShape(shape, slide.SlideIndex)
        End Function

        ''' <summary>
        ''' The JSON is deserialized into PowerPointShapeInfo and goes through the same lookup.
        ''' </summary>
        Public Function GetShape(shapeInfo As JObject) As IShape Implements IShapeService.GetShape
            Return GetShape(shapeInfo.ToObject(Of PowerPointShapeInfo)())
        End Function


        Private Function GetSlideAndShape(shapeInfo As ShapeInfo) As ValueTuple(Of Slide, PowerPointShape)
            Dim newShape As PowerPointShape = GetShape(shapeInfo)
            Dim psi = DirectCast(shapeInfo, PowerPointShapeInfo)
            Dim slide = GetSlideWithId(psi.SlideId, _attachedWindow)

            Return (slide, newShape)
        End Function

        Private Shared Sub OverwriteShape(slide As Slide, original As Shape, copy As Shape)
            ' The z-order position and name must be read before deletion, because the original
            ' shape is unusable afterwards.
            Dim position As Integer = original.ZOrderPosition
            Dim name As String = original.Name
            DeleteShape(slide, original)
            SetShapeZOrderPosition(copy, position)
            copy.SaferSetName(name)
        End Sub

        Private Shared Sub DeleteShape(slide As Slide, shape As Shape)
            ' Deleting a placeholder can make PowerPoint restore an empty layout placeholder. It
            ' is detected by comparing placeholder IDs before and after the deletion. It is placed
            ' one step below the old position, so the copy, moved there next, sits directly above
            ' it. For example, an original at 3 leaves the new placeholder at 2 and the copy at 3.
            If shape.Type <> Microsoft.Office.Core.MsoShapeType.msoPlaceholder Then
                shape.Delete()
            Else
                Dim position As Integer = shape.ZOrderPosition
                Dim oldPlaceholderIds = GetPlaceholderIds(slide)
                shape.Delete()
                Dim newPlaceholder As Shape = GetNewPlaceholder(slide, oldPlaceholderIds)

                If newPlaceholder IsNot Nothing Then
                    SetShapeZOrderPosition(newPlaceholder, position - 1)
                End If
            End If
        End Sub

        Private Shared Function GetPlaceholderIds(slide As Slide) As IEnumerable(Of Integer)
            Return slide.PlaceholderList().Select(Function(p) p.Id).ToList()
        End Function

        Private Shared Function GetNewPlaceholder(slide As Slide, oldPlaceholderIds As IEnumerable(Of Integer)) As Shape
            ' Returns Nothing when no new placeholder appeared; SingleOrDefault throws if more
            ' than one did.
            Return slide.PlaceholderList().SingleOrDefault(Function(p) Not oldPlaceholderIds.Contains(p.Id))
        End Function

        ''' <summary>
        ''' Moves the shape one step at a time until its ZOrderPosition equals the requested value.
        ''' </summary>
        Private Shared Sub SetShapeZOrderPosition(shape As Shape, position As Integer)
            With shape
                While .ZOrderPosition > position
                    .ZOrder(Microsoft.Office.Core.MsoZOrderCmd.msoSendBackward)
                End While

                While .ZOrderPosition < position
                    .ZOrder(Microsoft.Office.Core.MsoZOrderCmd.msoBringForward)
                End While
            End With
        End Sub
    End Class
End Namespace
