' Walks a PowerPoint SlideRange like SlidesColorReplacer but updates a wait form before each
' slide, so the user sees which slide index is being recolored.
Imports LorviLin.Engine.Tools.UI
Imports PPT = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.ColorReplacement.ColorReplacers

    Friend Class SlidesColorReplacerWithWaitForm

        Private ReadOnly _slideColorReplacer As ISlideColorReplacer

        Public Sub New(ByVal slideColorReplacer As ISlideColorReplacer)
            _slideColorReplacer = slideColorReplacer
        End Sub

        Public Sub ReplaceInSlides(ByVal slides As PPT.SlideRange, ByVal colorReplacementAction As IColorReplacementAction, ByVal waitForm As WaitForm)
            For Each slide As PPT.Slide In slides
                SetLabelIfWaitFormIsNotNothing(waitForm, slide.SlideIndex.ToString(), "Slide")
                _slideColorReplacer.Replace(slide, colorReplacementAction)
            Next
        End Sub

        ''' <summary>
        ''' The form is optional: with Nothing the label step is skipped. The label is built as
        ''' type, colon, name, for example "Slide: 4".
        ''' </summary>
        Public Shared Sub SetLabelIfWaitFormIsNotNothing(ByVal waitForm As WaitForm, ByVal name As String, ByVal type As String)
            If Not waitForm Is Nothing Then
                waitForm.SetLabel(type & ": " & name)
            End If
        End Sub
    End Class
End Namespace
