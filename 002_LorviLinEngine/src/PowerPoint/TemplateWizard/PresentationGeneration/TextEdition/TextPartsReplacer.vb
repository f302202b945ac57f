Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerPoint.DynamicParts.TextParts

Namespace PowerPoint.TemplateWizard.PresentationGeneration.TextEdition
    ''' <summary>
    ''' Replaces the text parts of every slide of the generated presentation with the wizard's
    ''' values, the slide count being taken once the slides are final.
    ''' </summary>
    Public Class TextPartsReplacer
        Private ReadOnly _textPartFinder As TextPartFinder

        Public Sub New(textPartFinder As TextPartFinder)
            _textPartFinder = textPartFinder
        End Sub

        Public Sub Update(presentation As Presentation)
            _textPartFinder.UpdateFromPresentation(presentation)
            For Each slide As Slide In presentation.Slides
                Call New ShapesTextReplacer(slide.Shapes.Cast(Of Shape)().ToList(), _textPartFinder).Update()
            Next
        End Sub
    End Class
End Namespace
