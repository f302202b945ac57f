' Extension on the PowerPoint Application that returns the first slide of the active selection. It
' throws NoSlideSelectedException when the tools helper returns no slide range.
Imports NoSlideSelectedException = LorviLin.Engine.PowerBi.Exceptions.NoSlideSelectedException
Imports LorviLin.Engine.PowerBiV2.Exceptions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBiV2.Helpers
    Module ApplicationExtensions
        <Runtime.CompilerServices.Extension()>
        Public Function GetActiveSlide(application As Application) As Slide
            Dim activeSlideRange As SlideRange = Tools.ToolsPpt.GetActiveSlidesOrNothing(application)
            If activeSlideRange Is Nothing Then Throw New NoSlideSelectedException
            ' SlideRange indexing starts at 1, so this is the first selected slide.
            Return activeSlideRange(1)
        End Function
    End Module
End Namespace
