Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide

Namespace PowerpointToolbox.TOCV3

    ''' <summary>
    ''' Finds the title slide of a presentation: its first slide based on the title slide layout
    ''' of the presentation's table of contents options.
    ''' </summary>
    Friend NotInheritable Class TitleSlideHelper

        Private Sub New()
        End Sub

        Friend Shared Function IsTitleSlideBasedOnLayout(slide As MsPowerPoint.Slide, titleLayout As Options.UsedLayouts.TocLayout) As Boolean
            If slide Is Nothing OrElse titleLayout Is Nothing OrElse Not titleLayout.IsSet() Then Return False
            Return slide.CustomLayout.Name = titleLayout.LayoutName AndAlso slide.Design.Name = titleLayout.DesignName
        End Function

        ''' <summary>
        ''' The wrapper of the title slide, or Nothing when no slide is based on the title slide layout.
        ''' </summary>
        Friend Shared Function GetTitleSlideWrapper(footerSourceShapeIds As List(Of String), presentation As IPresentationAsTocItem, shapeLinker As LayoutToContentSlideShapeLinker) As ITitleSlideWrapper
            Dim titleSlide As MsPowerPoint.Slide = FindTitleSlide(presentation)
            If titleSlide Is Nothing Then Return Nothing
            Return New TitleSlideWrapper(titleSlide, shapeLinker)
        End Function

        ''' <summary>
        ''' True for the title slide only; other slides on the title slide layout are content slides.
        ''' </summary>
        Friend Shared Function IsTitleSlide(slide As MsPowerPoint.Slide, presentation As IPresentationAsTocItem, footerSourceShapeIds As List(Of String)) As Boolean
            Dim titleSlide As MsPowerPoint.Slide = FindTitleSlide(presentation)
            Return titleSlide IsNot Nothing AndAlso slide IsNot Nothing AndAlso titleSlide.SlideID = slide.SlideID
        End Function

        Private Shared Function FindTitleSlide(presentation As IPresentationAsTocItem) As MsPowerPoint.Slide
            If presentation.tocOptions Is Nothing Then Return Nothing
            Dim titleLayout As Options.UsedLayouts.TocLayout = presentation.tocOptions.UsedSlideLayouts.TitleSliLayout
            For Each slide As MsPowerPoint.Slide In presentation.Pres.Slides
                If IsTitleSlideBasedOnLayout(slide, titleLayout) Then Return slide
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' The title slide and the footer source shapes it shows.
    ''' </summary>
    Friend Class TitleSlideWrapper
        Implements ITitleSlideWrapper

        Private ReadOnly _shapeLinker As LayoutToContentSlideShapeLinker

        Friend Sub New(slide As MsPowerPoint.Slide, shapeLinker As LayoutToContentSlideShapeLinker)
            Me.Slide = slide
            _shapeLinker = shapeLinker
        End Sub

        Public ReadOnly Property Slide As MsPowerPoint.Slide Implements ITitleSlideWrapper.Slide

        Public Function GetFooterSourceShapes(footerSourceShapeIds As List(Of String)) As Dictionary(Of String, MsPowerPoint.Shape) Implements ITitleSlideWrapper.GetFooterSourceShapes
            Return _shapeLinker.GetLinkedShapes(Slide, footerSourceShapeIds)
        End Function
    End Class
End Namespace
