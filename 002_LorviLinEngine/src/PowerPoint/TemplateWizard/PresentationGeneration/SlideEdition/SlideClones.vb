Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    ''' <summary>
    ''' The clones built for one slide-clone part of a dynamic template. Replacing the part inserts
    ''' each clone after the template slide, in order, then deletes the template slide.
    ''' </summary>
    Public Class SlideClones
        Private ReadOnly _presentation As Presentation
        Private ReadOnly _slidePart As SlidePart

        Public ReadOnly Property Clones As List(Of SlideClone)

        Public ReadOnly Property SlidePartId As String
            Get
                Return _slidePart.Id
            End Get
        End Property

        Public Sub New(presentation As Presentation, slidePart As SlidePart, clones As List(Of SlideClone))
            _presentation = presentation
            _slidePart = slidePart
            Me.Clones = clones
        End Sub

        Public Sub ReplaceSlideClonePart()
            Dim sourceSlideIndex = _slidePart.Slide.SlideIndex
            For cloneIndex = 0 To Clones.Count - 1
                Clones(cloneIndex).Insert(_presentation, sourceSlideIndex, cloneIndex)
            Next
            _slidePart.Slide.Delete()
        End Sub
    End Class
End Namespace
