' Holds the options that decide what a section divider lists, plus a filter that applies them to a
' list of TOC items. ScreenItemsForDisplay copies the input list, stores the section being built
' and a copy of these options in Shared fields, then lets RemoveAll call ShouldBeDiscarded on each
' item. ShouldBeDiscarded reads only that stored state, so it gives meaningful results only inside
' such a call. Because the fields are Shared, every instance and every thread uses the same
' values.
Imports System.ComponentModel

Namespace PowerpointToolbox.TOCV3.Options

    <Serializable()>
    <Common.Attributes.SerializedIn("TocContentOptions", Common.Attributes.Method.XmlInsidePpPres, "Stored in the Presentation Tags")>
    Public Structure SectionContentOptions

        <System.Xml.Serialization.XmlElement("ContainsOwnSubSection")>
        <Description("If set to true, section dividers *can* contain titles of the section's own subsections. Users will be able to choose to have them or not.")>
        <Browsable(False)>
        Public Property CanContainOwnSubSections() As Boolean

        <Description("If set to true, section dividers *can* contain titles of the section's slides. Users will be able to choose to have them or not.")>
        <System.Xml.Serialization.XmlElement("ContainsOwnSlide")>
        <Browsable(False)>
        Public Property CanContainOwnSlideTitles() As Boolean

        <Description("If set to true, section dividers will list the titles of other sections.")>
        <Browsable(False)>
        Public Property ContainsOtherSections() As Boolean

        <Description("If set to true, sections dividers will list the titles of other subsections.")>
        <Browsable(False)>
        Public Property ContainsOthersSubsection() As Boolean

        <Description("If set to true, section dividers will list appendices' titles.")>
        <Browsable(False)>
        Public Property containsAppendix() As Boolean

        <Description("If set to true, section dividers will list the titles of unnumbered sections.")>
        <Browsable(False)>
        Public Property containsUnnumberedSections() As Boolean

        <Description("Text to be inserted in the divider slide title. If empty, LorviLin will leave the divider slide title untouched.")>
        <Browsable(False)>
        Public Property SlideTitle() As String

        <NonSerialized>
        Dim _tocOptions As TocContentOptions
        Dim Shared _sectionUnderStudy As Section
        Dim Shared _currentSectionOptions As SectionContentOptions

        ''' <summary>
        ''' Returns a new filtered list and leaves itemList unmodified. tocOptions supplies the
        ''' user's choices for showing a divider's own subsections and slide titles.
        ''' </summary>
        Public Function ScreenItemsForDisplay(itemList As List(Of TocItem), currentSection As Section, tocOptions As TocContentOptions) As List(Of TocItem)
            Dim newItemList As New List(Of TocItem)()
            newItemList.AddRange(itemList)

            _sectionUnderStudy = currentSection
            ' Me is a structure, so this stores a copy of the current option values, not a
            ' reference to them.
            _currentSectionOptions = Me
            _tocOptions = tocOptions

            newItemList.RemoveAll(AddressOf ShouldBeDiscarded)

            ' Only the section reference is cleared afterwards. The copied options remain in the
            ' Shared field until the next call.
            _sectionUnderStudy = Nothing

            Return newItemList
        End Function

        ''' <summary>
        ''' Returns True when the item must be removed from the divider's list. Item types that no
        ''' Case handles are kept.
        ''' </summary>
        Friend Function ShouldBeDiscarded(tocItem As TocItem) As Boolean
            With _currentSectionOptions
                Select Case tocItem.Type
                    Case TocItem.TocItemType.Section
                        ' The section whose divider is being built is always kept, whatever the
                        ' other flags say.
                        If tocItem Is _sectionUnderStudy Then Return False
                        ' Another section is dropped unless ContainsOtherSections is set and it is
                        ' either numbered or unnumbered sections are allowed. With
                        ' ContainsOtherSections True and containsUnnumberedSections False, only
                        ' numbered sections survive this test.
                        Dim must_be_a_numbered_section As Boolean = Not (.ContainsOtherSections AndAlso (.containsUnnumberedSections OrElse DirectCast(tocItem, Section).IsNumbered))
                        Dim should_avoid_appendix As Boolean = Not .containsAppendix AndAlso DirectCast(tocItem, Section).IsAppendix
                        Return must_be_a_numbered_section OrElse should_avoid_appendix
                    Case TocItem.TocItemType.SubSection
                        ' A subsection counts as an excluded appendix only when it has a parent
                        ' section that is an appendix and containsAppendix is False.
                        Dim should_avoid_appendix As Boolean = Not .containsAppendix AndAlso DirectCast(tocItem, SubSection).ParentSection IsNot Nothing AndAlso DirectCast(tocItem, SubSection).ParentSection.IsAppendix
                        Dim should_hide_subSections As Boolean = Not _tocOptions.SectionDividersContainOwnSubSections
                        ' Subsections of the section under study pass this test even when that
                        ' section is an appendix. Subsections of other sections need
                        ' ContainsOthersSubsection and must not be excluded appendices.
                        Dim must_be_another_section As Boolean = DirectCast(tocItem, SubSection).ParentSection IsNot _sectionUnderStudy AndAlso (Not .ContainsOthersSubsection OrElse should_avoid_appendix)
                        Return should_hide_subSections OrElse must_be_another_section
                    Case TocItem.TocItemType.Slide
                        ' A slide title is kept only if the user enabled own slide titles and the
                        ' slide belongs to the section under study. Slides from any other section
                        ' are always removed.
                        Dim should_be_in_the_section_under_study As Boolean = _tocOptions.SectionDividersContainOwnSlideTitles AndAlso DirectCast(tocItem, SlideAsTocItem).ParentSection Is _sectionUnderStudy
                        Return Not should_be_in_the_section_under_study
                    ' TOC slides and title slides never appear on a divider.
                    Case TocItem.TocItemType.TocSlide, TocItem.TocItemType.TitleSlide
                        Return True
                End Select
            End With
            Return False

        End Function

    End Structure

End Namespace
