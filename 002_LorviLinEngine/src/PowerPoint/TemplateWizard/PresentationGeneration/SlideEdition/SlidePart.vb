Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    ''' <summary>
    ''' A slide of a dynamic template marked in its notes ("&lt;#SlideClone=Key#&gt;" or
    ''' "&lt;#SlideFromLibrary=Key#&gt;"): the key of the wizard field it depends on, and the slide.
    ''' </summary>
    Public Class SlidePart
        Public ReadOnly Property Id As String
        Public ReadOnly Property Slide As Microsoft.Office.Interop.PowerPoint.Slide

        Public Sub New(id As String, slide As Microsoft.Office.Interop.PowerPoint.Slide)
            Me.Id = id
            Me.Slide = slide
        End Sub
    End Class
End Namespace
