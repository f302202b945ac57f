Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator.ShowTags.ViewModels
    ''' <summary>
    ''' The tags around a selection, by element: the presentation, then each selected slide, then
    ''' each selected shape.
    ''' </summary>
    Public NotInheritable Class TagsRetriever
        Private Sub New()
        End Sub

        Public Shared Function GetTagsForSelection(application As Application, selection As Selection) As Dictionary(Of String, Tags)
            Dim tags As New Dictionary(Of String, Tags)
            If selection Is Nothing Then Return tags
            Dim presentation = application.ActivePresentation
            tags($"Presentation {presentation.Name}") = presentation.Tags
            If selection.Type = PpSelectionType.ppSelectionNone Then Return tags
            For Each slide As Slide In selection.SlideRange
                tags($"Slide {slide.SlideIndex}") = slide.Tags
            Next
            If selection.Type = PpSelectionType.ppSelectionShapes OrElse selection.Type = PpSelectionType.ppSelectionText Then
                For Each shape As Shape In selection.ShapeRange
                    tags($"Shape {shape.Name}") = shape.Tags
                Next
            End If
            Return tags
        End Function
    End Class
End Namespace
