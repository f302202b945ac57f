Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.TOCV3
    ''' <summary>
    ''' Reads the agenda's items from the slides, in slide order: agenda slides, section and
    ''' subsection dividers (from their tags), subsections started by a marker, and the other
    ''' slides (title slides left out). The presentation's item collections are filled anew.
    ''' </summary>
    Public Class TocItemsBuilder
        Private ReadOnly _toc As IPresentationAsTocItem

        Public Sub New(toc As IPresentationAsTocItem)
            _toc = toc
        End Sub

        Public Function BuildTocItemsFromSlidesAndUpdateTocItems() As List(Of TocItem)
            _toc.Sections.Clear()
            _toc.SubSectionsWithDivider.Clear()
            _toc.SubSectionsWithoutDivider.Clear()
            _toc.SlideItems.Clear()

            Dim items As New List(Of TocItem)
            Dim tocSlideCount = 0
            For Each slide As MsPowerPoint.Slide In _toc.Pres.Slides
                Dim index = slide.SlideIndex
                Select Case SlideTypeHelper.GetSlideType(slide, _toc)
                    Case SlideDAL.SlideType.TocSlide
                        tocSlideCount += 1
                        items.Add(_toc.NewTocSlideItem(index, tocSlideCount, slide.SlideID))
                    Case SlideDAL.SlideType.SectionDivider
                        Dim section = _toc.NewSection(index)
                        section.SlideId = slide.SlideID
                        section.Name = SlideDAL.GetSectionName(slide)
                        section.IsNumbered = Not TagKeys.SlideTags.SlideHasTag(slide, TagKeys.SlideTags.Toc.SectionIsUnNumbered)
                        section.IsAppendix = TagKeys.SlideTags.SlideHasTag(slide, TagKeys.SlideTags.Toc.SectionIsAppendices)
                        items.Add(section)
                    Case SlideDAL.SlideType.SubSectionDivider
                        Dim subSection = _toc.NewSubSection(index, GetLevel(slide.Tags(TagKeys.SlideTags.Toc.SubSectionLevel)), False)
                        subSection.SlideId = slide.SlideID
                        subSection.Name = SlideDAL.GetSectionName(slide)
                        items.Add(subSection)
                    Case SlideDAL.SlideType.SlideStartingSubSectionWithoutDivider
                        Dim marker = slide.TryGetSubsectionMarker()
                        Dim subSection = _toc.NewSubSection(index, GetLevel(marker.Tags(TagKeys.ShapesTags.Toc.SubSectionLevel)), True)
                        subSection.SlideId = slide.SlideID
                        subSection.Name = marker.TextFrame.TextRange.Text
                        items.Add(subSection)
                        items.Add(_toc.NewSlideItem(index, slide.SlideID))
                    Case Else
                        If Not _toc.IsTitleSlide(slide) Then items.Add(_toc.NewSlideItem(index, slide.SlideID))
                End Select
            Next
            Return items
        End Function

        ''' <summary>
        ''' A missing or unreadable level is level 1.
        ''' </summary>
        Private Shared Function GetLevel(tagValue As String) As Integer
            Dim level As Integer
            Return If(Integer.TryParse(tagValue, level) AndAlso level > 0, level, 1)
        End Function
    End Class
End Namespace
