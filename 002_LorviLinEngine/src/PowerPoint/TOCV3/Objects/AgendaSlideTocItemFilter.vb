Imports LorviLin.Engine.PowerpointToolbox.TOCV3

Namespace PowerPoint.TOCV3.Objects
    ''' <summary>
    ''' The items the global agenda slide lists, as its options say: sections (appendices and
    ''' unnumbered sections only when allowed), subsections and slide titles when the agenda shows
    ''' them, and items without a parent only when allowed. The children of a left-out section are
    ''' left out too.
    ''' </summary>
    Friend Class AgendaSlideTocItemFilter
        Implements ITocItemFilter

        Public Function Apply(tocItemList As IEnumerable(Of TocItem), tocContentOption As TocContentOptions) As List(Of TocItem) Implements ITocItemFilter.Apply
            Dim slideOptions = tocContentOption.TocSlidesOptions
            Dim kept As New List(Of TocItem)
            Dim excludedSections As New HashSet(Of Section)

            For Each item In tocItemList
                Select Case item.Type
                    Case TocItem.TocItemType.Section
                        Dim section = DirectCast(item, Section)
                        If (section.IsAppendix AndAlso Not slideOptions.ContainsAppendix) OrElse
                           (Not section.IsNumbered AndAlso Not slideOptions.ContainsUnNumberedSections) Then
                            excludedSections.Add(section)
                        Else
                            kept.Add(section)
                        End If
                    Case TocItem.TocItemType.SubSection
                        Dim subSection = DirectCast(item, SubSection)
                        If Not tocContentOption.TOCSlidesContainSubsectionTitles Then Continue For
                        If IsExcluded(subSection.ParentSection, excludedSections) Then
                            excludedSections.Add(subSection)
                        ElseIf subSection.ParentSection IsNot Nothing OrElse slideOptions.ContainsParentlessSubsections Then
                            kept.Add(subSection)
                        End If
                    Case TocItem.TocItemType.Slide
                        Dim slide = DirectCast(item, SlideAsTocItem)
                        If Not tocContentOption.TOCSlidesContainSlideTitles Then Continue For
                        If Not tocContentOption.ShowEmptySlideTitles AndAlso String.IsNullOrWhiteSpace(slide.Name) Then Continue For
                        Dim parent As Section = If(slide.ParentSubSection, slide.ParentSection)
                        If IsExcluded(parent, excludedSections) Then Continue For
                        If parent IsNot Nothing OrElse slideOptions.ContainsParentLessSlidesTitles Then kept.Add(slide)
                End Select
            Next
            Return kept
        End Function

        Private Shared Function IsExcluded(section As Section, excludedSections As HashSet(Of Section)) As Boolean
            While section IsNot Nothing
                If excludedSections.Contains(section) Then Return True
                Dim subSection = TryCast(section, SubSection)
                section = subSection?.ParentSection
            End While
            Return False
        End Function
    End Class
End Namespace
