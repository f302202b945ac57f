Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation

Namespace PowerPoint.ShapeManipulation.Locker
    ''' <summary>
    ''' Locks or unlocks the slides of a saved presentation through Open XML: a locked shape,
    ''' picture, group or frame can no longer be selected, moved, resized, rotated or edited in
    ''' PowerPoint.
    ''' </summary>
    Public NotInheritable Class OpenXmlSlidesLocker
        Private Sub New()
        End Sub

        ''' <summary>Runs the action on every slide of the file, then saves it.</summary>
        Public Shared Sub ForEachSlide(presentationPath As String, action As Action(Of P.SlideId, PresentationPart))
            Using document = PresentationDocument.Open(presentationPath, True)
                Dim presentationPart = document.PresentationPart
                For Each slideId In presentationPart.Presentation.SlideIdList.Elements(Of P.SlideId)().ToList()
                    action(slideId, presentationPart)
                Next
                presentationPart.Presentation.Save()
            End Using
        End Sub

        Public Shared Sub SetLockedSlidesState(presentationPath As String, lockSlides As Boolean)
            ForEachSlide(presentationPath, Sub(slideId, presentationPart) SetLockedSlideState(slideId, presentationPart, lockSlides))
        End Sub

        Public Shared Sub SetLockedSlideState(slideId As P.SlideId, presentationPart As PresentationPart, lockSlide As Boolean)
            Dim slidePart = DirectCast(presentationPart.GetPartById(slideId.RelationshipId), SlidePart)
            Dim tree = slidePart.Slide.CommonSlideData.ShapeTree
            For Each shape In tree.Descendants(Of P.Shape)()
                Dim drawingProperties = shape.NonVisualShapeProperties?.NonVisualShapeDrawingProperties
                If drawingProperties IsNot Nothing Then SetLocks(drawingProperties, New A.ShapeLocks With {.NoGrouping = True, .NoSelection = True, .NoRotation = True, .NoMove = True, .NoResize = True, .NoTextEdit = True}, lockSlide)
            Next
            For Each picture In tree.Descendants(Of P.Picture)()
                Dim drawingProperties = picture.NonVisualPictureProperties?.NonVisualPictureDrawingProperties
                If drawingProperties IsNot Nothing Then SetLocks(drawingProperties, New A.PictureLocks With {.NoGrouping = True, .NoSelection = True, .NoRotation = True, .NoMove = True, .NoResize = True}, lockSlide)
            Next
            For Each group In tree.Descendants(Of P.GroupShape)()
                Dim drawingProperties = group.NonVisualGroupShapeProperties?.NonVisualGroupShapeDrawingProperties
                If drawingProperties IsNot Nothing Then SetLocks(drawingProperties, New A.GroupShapeLocks With {.NoGrouping = True, .NoUngrouping = True, .NoSelection = True, .NoRotation = True, .NoMove = True, .NoResize = True}, lockSlide)
            Next
            For Each frame In tree.Descendants(Of P.GraphicFrame)()
                Dim drawingProperties = frame.NonVisualGraphicFrameProperties?.NonVisualGraphicFrameDrawingProperties
                If drawingProperties IsNot Nothing Then SetLocks(drawingProperties, New A.GraphicFrameLocks With {.NoGrouping = True, .NoSelection = True, .NoMove = True, .NoResize = True}, lockSlide)
            Next
            slidePart.Slide.Save()
        End Sub

        ''' <summary>Replaces the element's locks by the given ones, or removes them to unlock.</summary>
        Private Shared Sub SetLocks(Of TLocks As OpenXmlElement)(drawingProperties As OpenXmlCompositeElement, locks As TLocks, lockSlide As Boolean)
            drawingProperties.RemoveAllChildren(Of TLocks)()
            If lockSlide Then drawingProperties.PrependChild(locks)
        End Sub
    End Class
End Namespace
