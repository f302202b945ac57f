' Returns the first slide of PowerPoint's current slide selection, raising
' NoSlideSelectedException when the helper reports none.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.Tools

Namespace PowerBi.Service
    Public Class SlideService
        Implements ISlideService

        Private ReadOnly _application As Application
        Public Sub New()
            ' The parameterless constructor binds to the engine's shared PowerPoint application;
            ' the other accepts any instance.
            Me.New(Engine.PowerPoint.Application)
        End Sub

        Public Sub New(application As Application)
            _application = application
        End Sub

        Public Function GetActiveSlide() As Slide Implements ISlideService.GetActiveSlide
            Dim slideRange As SlideRange = ToolsPpt.GetActiveSlidesOrNothing(_application)

            If slideRange Is Nothing Then
                Throw New NoSlideSelectedException
            Else
                ' SlideRange indexing starts at 1, so Item(1) is the first selected slide even
                ' when several are selected.
                Return slideRange.Item(1)
            End If
        End Function
    End Class
End Namespace
