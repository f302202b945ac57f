' Selects, in the presentation's first document window, every slide whose ID is in the given set,
' and does nothing when none match.
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.SlideConverter.Converters
Public Class SlideConverterHelper
    Shared Sub SelectSlidesByID(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, slideIDs As IEnumerable(Of Integer))
        Dim slides As Slides = presentation.Slides
        Dim selectedSlides As List(Of Slide) = slides.ToList.Where(Function(slide) slideIDs.Contains(slide.SlideID)).ToList
        ' The indexes come from slides filtered in presentation order, so the range follows slide
        ' order regardless of the order of the IDs.
        Dim slidesIndexes As Integer() = selectedSlides.GetIndexes()
        If Not slidesIndexes.Any Then
            Return
        End If

        Dim windows As DocumentWindows = presentation.Windows
        Dim windowsList As DocumentWindow = windows(1)
        Dim slideRange As SlideRange = slides.Range(slidesIndexes)
        ToolsPpt.TrySelectSlides(slideRange, windowsList)
    End Sub
End Class
End Namespace
