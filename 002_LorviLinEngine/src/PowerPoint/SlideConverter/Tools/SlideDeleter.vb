' Deletes the slides chosen by SlideID and moves the selection to a nearby remaining slide.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.SlideConverter.Tools
    Public Class SlideDeleter

        ''' <summary>
        ''' Delete slide and return previous index or -1 if there is no more slides
        ''' </summary>
        Public Shared Function DeleteAndSelectPreviousIndex(presentation As Presentation, slideIDs() As Integer) As Integer
            Dim presentationSlides As Slides = presentation.Slides
            ' IDs that match no slide in the presentation are ignored.
            Dim deletedSlides As List(Of Slide) = presentationSlides _
                .ToList _
                .Where(Function(s) slideIDs.Contains(s.SlideID)) _
                .OrderBy(Function(slide) slide.SlideIndex) _
                .ToList


            If Not deletedSlides.Any Then
                Return -1
            End If

            Dim slidesIndexes() As Integer = deletedSlides.GetIndexes

            ' Deletion errors are swallowed, so the method goes on to the selection step with
            ' whatever slides remain.
            Try
                presentation.Slides.Range(slidesIndexes).Delete()
            Catch
            End Try

            If presentationSlides.Count = 0 Then
                Return -1
            End If

            ' For example, deleting slides 3 and 5 selects slide 2 and returns 2, while deleting
            ' slide 1 selects the new slide 1 and returns 0.
            Dim minIndex As Integer = slidesIndexes.Min
            Dim newIndex As Integer = If(minIndex > 1, minIndex - 1, minIndex)

            ToolsPpt.TrySelectSlides(presentationSlides.Range(New Integer() {newIndex}), presentation.Windows(1))

            Return minIndex - 1
        End Function
    End Class
End Namespace
