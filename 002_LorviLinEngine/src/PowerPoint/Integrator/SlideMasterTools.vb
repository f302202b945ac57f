Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.Integrator
    ''' <summary>
    ''' Slide master tools of the integrator.
    ''' </summary>
    Public Class SlideMasterTools

        ''' <summary>
        ''' The layouts of a new PowerPoint presentation.
        ''' </summary>
        Private Shared ReadOnly StandardLayouts As PpSlideLayout() = {
            PpSlideLayout.ppLayoutTitle,
            PpSlideLayout.ppLayoutText,
            PpSlideLayout.ppLayoutTwoColumnText,
            PpSlideLayout.ppLayoutTitleOnly,
            PpSlideLayout.ppLayoutBlank
        }

        ''' <summary>
        ''' Gives the slide master of the active presentation its standard layouts: a slide is added
        ''' with each standard layout, which PowerPoint adds to the master when the master lacks it,
        ''' and the slide is deleted again.
        ''' </summary>
        Public Shared Sub CreateStandardLayouts()
            Dim slides As Slides = Engine.PowerPoint.Application.ActivePresentation.Slides
            For Each layout As PpSlideLayout In StandardLayouts
                slides.Add(slides.Count + 1, layout).Delete()
            Next
        End Sub
    End Class
End Namespace
