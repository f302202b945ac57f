Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3
    Public NotInheritable Class SlideTypeHelper
        Private Sub New()
        End Sub

        ''' <summary>
        ''' What the slide is to the agenda, from its tags and its subsection marker.
        ''' </summary>
        Public Shared Function GetSlideType(slide As MsPowerPoint.Slide, presentationAsTocItem As IPresentationAsTocItem) As SlideDAL.SlideType
            If slide.IsGlobalAgendaSlide() Then Return SlideDAL.SlideType.TocSlide
            If slide.IsSectionDivider() Then Return SlideDAL.SlideType.SectionDivider
            If slide.IsSubsectionDivider() Then Return SlideDAL.SlideType.SubSectionDivider
            If slide.TryGetSubsectionMarker() IsNot Nothing Then Return SlideDAL.SlideType.SlideStartingSubSectionWithoutDivider
            Return SlideDAL.SlideType.Slide
        End Function
    End Class
End Namespace
