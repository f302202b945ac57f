' Holds the switches that decide what a subsection divider slide lists, and filters a TOC item
' list by them. ScreenItemsForDisplay copies the input list, then stores the subsection being
' built, a copy of these options and the TOC options in fields. List.RemoveAll then calls
' ShouldBeDiscarded on each item, and that predicate reads only those fields, so they must be set
' before RemoveAll runs. The Shared fields are common to every instance of the structure.
Imports LorviLin.Common.Attributes

Namespace PowerpointToolbox.TOCV3.Options

	''' <summary>
	''' Represents options that user can set for TOC content.
	''' </summary>
	<[Serializable]>
	<SerializedIn("TocContentOptions", Method.StoredInPresentationTags, "Stored in the Presentation Tags")>
	Public Structure SubSectionContentOptions

		<ComponentModel.Description("if set to true, subsection dividers will list the titles of other subsections belonging to the same parent section.")>
		<ComponentModel.Browsable(False)>
		Public Property ContainsOtherSubsections As Boolean

		''' <summary>
		''' Serialized under the element name ContainsOwnSlides. The slide filter reads the
		''' TOC-level SubSectionDividersContainOwnSlideTitles instead of this property.
		''' </summary>
		<ComponentModel.Description("If set to true, subsection dividers *can* contain titles of the subsection's slides. Users will be able to choose to have them or not.")>
		<Xml.Serialization.XmlElement("ContainsOwnSlides")>
		<ComponentModel.Browsable(False)>
		Public Property CanContainOwnSlideTitles As Boolean

		<ComponentModel.Description("If set to true, subsection dividers will display the title of its parent section.")>
		<ComponentModel.Browsable(False)>
		Public Property ContainsParentSection As Boolean

		<ComponentModel.Description("If set to true, subsection dividers will list the titles of other sections.")>
		<ComponentModel.Browsable(False)>
		Public Property ContainsOtherSections As Boolean

		<ComponentModel.Description("If set to true, subsection dividers will list appendices' titles.")>
		<ComponentModel.Browsable(False)>
		Public Property containsAppendix As Boolean

		<ComponentModel.Description("If set to true, subsection dividers will list the titles of unnumbered sections.")>
		<ComponentModel.Browsable(False)>
		Public Property containsUnnumberedSections As Boolean

		<ComponentModel.Description("Text to be inserted in the divider slide title. If empty, LorviLin will leave the divider slide title untouched.")>
		<ComponentModel.Browsable(False)>
		Public Property SlideTitle As String

		Private Shared _subSectionUnderStudy As SubSection
		Private Shared _currentSubSectionOptions As SubSectionContentOptions

		<NonSerialized>
		Private _tocOptions As TocContentOptions

		''' <summary>
		''' Returns all items to be displayed on the divider page, based on currentSubSection and on TOC options.
		''' </summary>
		Public Function ScreenItemsForDisplay(itemList As List(Of TocItem), currentSubSection As SubSection, tocOptions As TocContentOptions) As List(Of TocItem)
			Dim returnedList As New List(Of TocItem)
			' Filtering works on a copy, so the caller's list keeps all its items.
			returnedList.AddRange(itemList)

			_subSectionUnderStudy = currentSubSection
			' The predicate reads the options through this copy of Me, taken before filtering
			' starts.
			_currentSubSectionOptions = Me
			_tocOptions = tocOptions
			returnedList.RemoveAll(AddressOf ShouldBeDiscarded)
			' Only the subsection is cleared afterwards. The options copy and _tocOptions keep the
			' last values.
			_subSectionUnderStudy = Nothing

			Return returnedList
		End Function

		''' <summary>
		''' Returns True if the given item should NOT be displayed based on the SubSectionUnderStudy and the current divider options. False otherwise
		''' </summary>
		Private Function ShouldBeDiscarded(tocItem As TocItem) As Boolean

			With _currentSubSectionOptions

				Select Case tocItem.Type

					Case TocItem.TocItemType.Section
						Dim appendixIgnored As Boolean = Not .containsAppendix AndAlso DirectCast(tocItem, Section).IsAppendix
						' A section is kept only if all three tests pass: ContainsParentSection is
						' on; ContainsOtherSections is on or the item is the parent; and
						' containsUnnumberedSections is on or the section is numbered. With
						' ContainsParentSection off, every section is dropped, even the parent.
						Dim sectionWillNotDisplayed As Boolean = Not .ContainsParentSection OrElse
																  Not (.ContainsOtherSections OrElse tocItem Is _subSectionUnderStudy.ParentSection) OrElse
																  Not (.containsUnnumberedSections OrElse DirectCast(tocItem, Section).IsNumbered)
						Return sectionWillNotDisplayed OrElse appendixIgnored

					Case TocItem.TocItemType.SubSection
						Dim currentSubSection As SubSection = DirectCast(tocItem, SubSection)
						' The studied subsection itself is always kept. Its siblings under the
						' same parent are kept only with ContainsOtherSubsections.
						Dim subSectionWillBeDisplayed As Boolean = tocItem Is _subSectionUnderStudy OrElse
																   (.ContainsOtherSubsections AndAlso currentSubSection.ParentSection Is _subSectionUnderStudy.ParentSection)

						Return Not subSectionWillBeDisplayed

					Case TocItem.TocItemType.Slide
						' A slide survives only when the TOC option allows own slide titles and
						' the slide belongs to the studied subsection.
						Return Not (_tocOptions.SubSectionDividersContainOwnSlideTitles AndAlso
								   (DirectCast(tocItem, SlideAsTocItem).ParentSubSection) Is _subSectionUnderStudy)

					' TOC slides and title slides never appear on a divider.
					Case TocItem.TocItemType.TocSlide, TocItem.TocItemType.TitleSlide
						Return True

				End Select

				' Any other item type is kept.
				Return False

			End With
		End Function

	End Structure

End Namespace
