Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.TOCV3.Options
    ''' <summary>
    ''' The layouts the agenda gives its slides: title slide, agenda (TOC) slides, section and
    ''' sub-section dividers and, when set, appendix dividers. Saved with TocContentOptions, so each
    ''' layout is kept by its design (master) name and layout name, and looked up in the presentation
    ''' when used.
    ''' </summary>
    <Serializable()>
    Public Class UsedLayouts
        Public TitleSliLayout As New TitleSlideLayout
        Public TocSlidesLayout As New TocLayout
        Public SectionLayout As New TocLayout
        Public SubsectionLayout As New TocLayout
        Public AppendixLayout As New TocLayout

        ''' <summary>
        ''' One layout by names; empty names mean not chosen yet.
        ''' </summary>
        <Serializable()>
        Public Class TocLayout
            Public LayoutName As String = String.Empty
            Public DesignName As String = String.Empty

            Public Function IsSet() As Boolean
                Return LayoutName <> String.Empty AndAlso DesignName <> String.Empty
            End Function

            Public Function GetDesignFromPres(pres As Presentation) As Design
                For Each design As Design In pres.Designs
                    If design.Name = DesignName Then Return design
                Next
                Return Nothing
            End Function

            Public Function IsDesignFoundInPres(pres As Presentation) As Boolean
                Return GetDesignFromPres(pres) IsNot Nothing
            End Function

            ''' <summary>
            ''' The layout of that name in the design of that name, or Nothing.
            ''' </summary>
            Public Function GetLayoutFromPres(pres As Presentation) As CustomLayout
                Dim design = GetDesignFromPres(pres)
                If design Is Nothing Then Return Nothing
                For Each layout As CustomLayout In design.SlideMaster.CustomLayouts
                    If layout.Name = LayoutName Then Return layout
                Next
                Return Nothing
            End Function

            Public Function IsFoundInPres(pres As Presentation) As Boolean
                Return GetLayoutFromPres(pres) IsNot Nothing
            End Function

            Public Sub AssignFirstDesignFound(pres As Presentation)
                DesignName = pres.Designs(1).Name
            End Sub

            ''' <summary>
            ''' Takes the design's first layout with no body or content placeholder (a divider-like
            ''' layout); the design's first layout when all have one.
            ''' </summary>
            Public Overridable Sub AssignFirstLayoutWithoutContentPlaceholder(design As Design)
                Dim chosen As CustomLayout = design.SlideMaster.CustomLayouts(1)
                For Each layout As CustomLayout In design.SlideMaster.CustomLayouts
                    If Not HasContentPlaceholder(layout) Then
                        chosen = layout
                        Exit For
                    End If
                Next
                LayoutName = chosen.Name
                DesignName = design.Name
            End Sub

            Private Shared Function HasContentPlaceholder(layout As CustomLayout) As Boolean
                For Each shape As Shape In layout.Shapes.Placeholders
                    Select Case shape.PlaceholderFormat.Type
                        Case PpPlaceholderType.ppPlaceholderBody, PpPlaceholderType.ppPlaceholderObject, PpPlaceholderType.ppPlaceholderVerticalBody
                            Return True
                    End Select
                Next
                Return False
            End Function

            ''' <summary>
            ''' Adds a slide on this layout at slideIndex.
            ''' </summary>
            Public Function CreateSlideFromLayout(pres As Presentation, slideIndex As Integer) As Slide
                Dim layout = GetLayoutFromPres(pres)
                If layout Is Nothing Then Throw New TocException($"Layout '{LayoutName}' of '{DesignName}' is not in the presentation.")
                Return pres.Slides.AddSlide(slideIndex, layout)
            End Function
        End Class

        ''' <summary>
        ''' Puts the slide on the layout when it is on another one.
        ''' </summary>
        Public Sub UpdateSlideLayout(slide As Slide, layout As CustomLayout, slideIndex As Integer)
            If layout Is Nothing OrElse slide Is Nothing Then Return
            If slide.CustomLayout IsNot layout Then slide.CustomLayout = layout
        End Sub

        ''' <summary>
        ''' Section dividers take the section layout. Appendix dividers keep theirs while an
        ''' appendix layout is set, unless includeAppendices.
        ''' </summary>
        Public Sub UpdateSectionSlidesLayouts(toc As IPresentationAsTocItem, includeAppendices As Boolean)
            Dim layout = SectionLayout.GetLayoutFromPres(toc.Pres)
            For Each section In toc.Sections.Values
                If section.IsAppendix AndAlso AppendixLayout.IsSet() AndAlso Not includeAppendices Then Continue For
                UpdateSlideLayout(toc.Pres.Slides(section.currentSlideIndex), layout, section.currentSlideIndex)
            Next
        End Sub

        Public Sub UpdateAppendixSlidesLayouts(toc As IPresentationAsTocItem)
            Dim layout = AppendixLayout.GetLayoutFromPres(toc.Pres)
            For Each section In toc.Sections.Values.Where(Function(s) s.IsAppendix)
                UpdateSlideLayout(toc.Pres.Slides(section.currentSlideIndex), layout, section.currentSlideIndex)
            Next
        End Sub

        Public Sub UpDateSubSectionSlidesLayouts(toc As IPresentationAsTocItem)
            Dim layout = SubsectionLayout.GetLayoutFromPres(toc.Pres)
            For Each subSection In toc.SubSectionsWithDivider.Values
                UpdateSlideLayout(toc.Pres.Slides(subSection.currentSlideIndex), layout, subSection.currentSlideIndex)
            Next
        End Sub

        Public Sub UpDateGlobalTocSlidesLayouts(toc As IPresentationAsTocItem)
            Dim layout = TocSlidesLayout.GetLayoutFromPres(toc.Pres)
            For Each tocSlide In toc.GetElementsOfType(TocItem.TocItemType.TocSlide)
                UpdateSlideLayout(toc.Pres.Slides(tocSlide.currentSlideIndex), layout, tocSlide.currentSlideIndex)
            Next
        End Sub
    End Class
End Namespace
