Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.ShapeEdition
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
Imports LorviLin.Engine.PowerPoint.TemplateWizard.PresentationGeneration.TextEdition

Namespace PowerPoint.TemplateWizard.PresentationGeneration
    ''' <summary>
    ''' The three replacers that turn the template's slide, shape and text parts into the wizard's
    ''' content.
    ''' </summary>
    Public Class DynamicPartsReplacers
        Public ReadOnly Property SlidePartsReplacer As SlidePartsReplacer
        Public ReadOnly Property ShapePartsReplacer As ShapePartsReplacer
        Public ReadOnly Property TextPartsReplacer As TextPartsReplacer

        Public Sub New(slidePartsReplacer As SlidePartsReplacer, shapePartsReplacer As ShapePartsReplacer, textPartsReplacer As TextPartsReplacer)
            Me.SlidePartsReplacer = slidePartsReplacer
            Me.ShapePartsReplacer = shapePartsReplacer
            Me.TextPartsReplacer = textPartsReplacer
        End Sub
    End Class
End Namespace
