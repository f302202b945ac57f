Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Chrono
Imports LorviLin.Common.List
Imports LorviLin.Common.Logging

Namespace Tools.Extensions

    Public Module PptSlideRangeExtensionsForAgenda

        ''' <summary>
        ''' Method to remove the subsection marker on each slide if exists.
        ''' Doesn't do anything otherwise.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub RemoveSubsectionMarkers(slides As SlideRange)
            ' Each slide loses at most its first marker; an empty range does nothing.
            Dim slidesToListOfSlide As List(Of Slide) = slides.ToList
            slidesToListOfSlide.ForEach(Sub(s) s.RemoveSubsectionMarker())
        End Sub


    End Module
End Namespace
