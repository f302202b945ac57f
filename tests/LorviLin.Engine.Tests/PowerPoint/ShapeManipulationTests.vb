Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports Xunit
Imports A = DocumentFormat.OpenXml.Drawing
Imports P = DocumentFormat.OpenXml.Presentation

Namespace PowerPoint
    ''' <summary>
    ''' Locking slides: in the saved file, every shape and picture of a locked slide can no longer
    ''' be selected, moved or resized; unlocking gives them back.
    ''' </summary>
    Public Class ShapeManipulationTests
        Private Shared Function NewPresentationFile(slideCount As Integer) As String
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pptx")
            Using document = PresentationDocument.Create(path, DocumentFormat.OpenXml.PresentationDocumentType.Presentation)
                Dim presentationPart = document.AddPresentationPart()
                presentationPart.Presentation = New P.Presentation(New P.SlideIdList())
                For index = 1 To slideCount
                    Dim slidePart = presentationPart.AddNewPart(Of SlidePart)()
                    slidePart.Slide = New P.Slide(New P.CommonSlideData(New P.ShapeTree(
                        New P.NonVisualGroupShapeProperties(New P.NonVisualDrawingProperties With {.Id = 1UI, .Name = ""}, New P.NonVisualGroupShapeDrawingProperties(), New P.ApplicationNonVisualDrawingProperties()),
                        New P.GroupShapeProperties(),
                        New P.Shape(New P.NonVisualShapeProperties(New P.NonVisualDrawingProperties With {.Id = 2UI, .Name = "Box"}, New P.NonVisualShapeDrawingProperties(), New P.ApplicationNonVisualDrawingProperties()), New P.ShapeProperties()),
                        New P.Picture(New P.NonVisualPictureProperties(New P.NonVisualDrawingProperties With {.Id = 3UI, .Name = "Logo"}, New P.NonVisualPictureDrawingProperties(), New P.ApplicationNonVisualDrawingProperties()), New P.BlipFill(), New P.ShapeProperties()))))
                    presentationPart.Presentation.SlideIdList.Append(New P.SlideId With {.Id = CUInt(255 + index), .RelationshipId = presentationPart.GetIdOfPart(slidePart)})
                Next
                presentationPart.Presentation.Save()
            End Using
            Return path
        End Function

        Private Shared Function Locks(path As String) As List(Of (shape As A.ShapeLocks, picture As A.PictureLocks))
            Using document = PresentationDocument.Open(path, False)
                Return document.PresentationPart.SlideParts.Select(Function(part) (part.Slide.Descendants(Of A.ShapeLocks)().SingleOrDefault(), part.Slide.Descendants(Of A.PictureLocks)().SingleOrDefault())).ToList()
            End Using
        End Function

        <Fact>
        Public Sub LockedSlidesCannotBeEditedAndUnlockedOnesCanAgain()
            Dim path = NewPresentationFile(2)

            OpenXmlSlidesLocker.SetLockedSlidesState(path, True)
            For Each slideLocks In Locks(path)
                Assert.True(slideLocks.shape.NoSelection.Value AndAlso slideLocks.shape.NoMove.Value AndAlso slideLocks.shape.NoResize.Value AndAlso slideLocks.shape.NoTextEdit.Value)
                Assert.True(slideLocks.picture.NoSelection.Value AndAlso slideLocks.picture.NoMove.Value)
            Next

            ' Locking again leaves one set of locks per shape.
            OpenXmlSlidesLocker.SetLockedSlidesState(path, True)
            Assert.Equal(2, Locks(path).Where(Function(slideLocks) slideLocks.shape IsNot Nothing).Count())

            OpenXmlSlidesLocker.SetLockedSlidesState(path, False)
            Assert.All(Locks(path), Sub(slideLocks) Assert.True(slideLocks.shape Is Nothing AndAlso slideLocks.picture Is Nothing))
            File.Delete(path)
        End Sub

        <Fact>
        Public Sub OnlyTheSlidesTheCallerPicksAreLocked()
            Dim path = NewPresentationFile(2)
            OpenXmlSlidesLocker.ForEachSlide(path, Sub(slideId, presentationPart)
                                                       If slideId.Id.Value = 256UI Then OpenXmlSlidesLocker.SetLockedSlideState(slideId, presentationPart, True)
                                                   End Sub)
            Dim slideLocks = Locks(path)
            Assert.NotNull(slideLocks(0).shape)
            Assert.Null(slideLocks(1).shape)
            File.Delete(path)
        End Sub
    End Class
End Namespace
