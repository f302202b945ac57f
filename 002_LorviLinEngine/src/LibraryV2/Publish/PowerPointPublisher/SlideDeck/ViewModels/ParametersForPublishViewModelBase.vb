' Holds the user's choices for publishing a PowerPoint slide range: which slides to link back to
' their library sources, whether to lock them for pushed updates, and which publisher to build
' from those choices. The constructor wraps each slide in a selectable view model, ordered by
' slide index, and subscribes to its selection changes. This keeps the selection, the select-all
' box, the selected count and the link flag in step. Setting LinkDeckToSources or
' LockSlidesPushUpdates recomputes dependent state, raises property notifications and then
' ParametersChanged. Subclasses supply the lock label, lock availability and deck mode, and call
' the protected publisher helpers.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Publish.Publisher.Decorators
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
	Public MustInherit Class ParametersForPublishViewModelBase
		Inherits NotifyPropertyChangedBase

		''' <summary>
		''' Passed on to the decorator that keeps unselected library slides unlinked while
		''' publishing.
		''' </summary>
		Private ReadOnly _libraryIndividualSlideEnabling As ILibraryIndividualSlideEnabling

		''' <summary>
		''' Count of slides whose IsSelected is true, including locked ones. Only
		''' UpdateNumberOfSelectedSlides refreshes it. It is the numerator shown by
		''' SelectedSlidesOutOfSelectableSlides and the value tested against zero to decide linking.
		''' </summary>
		Private _selectedSlidesOutOfSelectableSlides As Integer

		Private ReadOnly _titleSlideService As ITitleSlideService

		''' <summary>
		''' Raised after a change that can alter the publish parameters, for listeners outside
		''' property binding.
		''' </summary>
		Public Event ParametersChanged()

		Protected ReadOnly Property SlideRange As MsPowerPoint.SlideRange
		Public ReadOnly Property LinkToSource As String
		Public ReadOnly Property Slides As IList(Of SelectableSlideViewModel)
		Public MustOverride ReadOnly Property LockCheckBoxLabel As String
		Public MustOverride ReadOnly Property CanLock As Boolean
		Public MustOverride Property PublishAsDeck As Boolean

		''' <summary>
		''' The checks run in priority order. Office refusing locks wins over locked slides, and
		''' locked slides win over the unlockable warning. The warning needs locking to be
		''' explicitly True, since a Nothing value counts as false. It also needs some slide that is
		''' an agenda slide, a divider or a title slide. If no check matches, the result is an empty
		''' string.
		''' </summary>
		Public ReadOnly Property InformationMessage As String
			Get
				If Not OfficeVersionAllowsLocking Then
					Return Messages.LibraryV2.Publish.PublishWindow.ForbiddenToLockInPowerPoint2013
				Else
					If AreAnyLockedSlides Then
						Return Messages.LibraryV2.Publish.PublishWindow.UnlockInformation
					Else
						If LockSlidesPushUpdates AndAlso AreAnyNotLockableSlides Then
							Return Messages.LibraryV2.Publish.PublishWindow.UnlockableWarning
						Else
							Return ""
						End If
					End If
				End If
			End Get
		End Property

		Public ReadOnly Property AreAnyLockedSlides As Boolean
			Get
				Return GetLockedSlides().Any()
			End Get
		End Property

		Protected Function GetLockedSlides() As IEnumerable(Of SelectableSlideViewModel)
			Return Slides.Where(Function(s) s.IsLocked)
		End Function

		Private _linkDeckToSources As Boolean

		Public Property LinkDeckToSources As Boolean
			Get
				Return _linkDeckToSources
			End Get
			Set
				' Turning linking on with nothing selected first selects every selectable slide,
				' so linking does not start from an empty selection. UpdateLockedSlidesValue then
				' resets the lock choice from the slides' current lock states, discarding any
				' earlier user choice.
				_linkDeckToSources = Value
				If _linkDeckToSources Then
					SelectAllIfNoSlideIsSelected()
				End If
				UpdateLockedSlidesValue()
				NotifyPropertiesChanged("LinkDeckToSources", "CanLock")
				RaiseEvent ParametersChanged()
			End Set
		End Property

		Private Sub SelectAllIfNoSlideIsSelected()
			If _selectedSlidesOutOfSelectableSlides = 0 Then
				SelectAllChecked = True
			End If
		End Sub

		''' <summary>
		''' Linking is offered only when no slide in the range is locked and at least one slide came
		''' individually from the library. Subclasses can narrow this rule.
		''' </summary>
		Public Overridable ReadOnly Property CanLink As Boolean
			Get
				Return Not AreAnyLockedSlides AndAlso AreAnyLinkeableSlides
			End Get
		End Property

		Protected ReadOnly Property AreAnyLinkeableSlides As Boolean
			Get
				Return GetLinkeableSlideViewModels.Any()
			End Get
		End Property

		Private _selectAllChecked As Boolean

		Public Property SelectAllChecked As Boolean
			Get
				Return _selectAllChecked
			End Get
			Set
				' The equality guard stops a re-assignment from re-applying the selection to every
				' slide. UpdateSelectAllChecked writes the field directly for the same reason.
				If Value = _selectAllChecked Then
					Return
				End If
				_selectAllChecked = Value
				SetAllSelectableSlidesSelectionTo(_selectAllChecked)
				NotifyPropertyChanged("SelectAllChecked")
			End Set
		End Property

		''' <summary>
		''' True only when some library slide is not locked. Locked slides stay selected and
		''' select-all never touches them.
		''' </summary>
		Public ReadOnly Property CanSelectAll As Boolean
			Get
				If AreAnyLinkeableSlides Then
					Return Slides.Any(Function(s) s.IsIndividualSlideFromLibrary AndAlso Not s.IsLocked)
				Else
					Return False
				End If
			End Get
		End Property

		''' <summary>
		''' Counts every slide in the range, whether or not it is selected.
		''' </summary>
		Public ReadOnly Property HaveMoreThanOneSlideSelected As Boolean
			Get
				Return Slides.Count > 1
			End Get
		End Property

		''' <summary>
		''' The numerator counts every selected slide, while the denominator counts only library
		''' slides. For example, 2 selected slides and 4 library slides, in a range of 6, format the
		''' SelectAll message with 2 and 4.
		''' </summary>
		Public ReadOnly Property SelectedSlidesOutOfSelectableSlides As String
			Get
				Dim nbSelectableSlides = Slides.Where(Function(s) s.IsIndividualSlideFromLibrary).Count()
				Return String.Format(Messages.LibraryV2.Publish.PublishWindow.SelectAll, _selectedSlidesOutOfSelectableSlides, _
					nbSelectableSlides)
			End Get
		End Property

		Private ReadOnly Property AreAllSlidesLocked As Boolean
			Get
				Return Slides.All(Function(s) s.IsLocked)
			End Get
		End Property

		Protected ReadOnly Property OfficeVersionAllowsLocking As Boolean

		''' <summary>
		''' Tri-state value. UpdateLockedSlidesValue sets True when all slides are locked, False
		''' when none are, and Nothing when they are mixed. Callers may later change it through the
		''' setter.
		''' </summary>
		Private _lockSlidesPushUpdates As Boolean? = Nothing

		Public Property LockSlidesPushUpdates As Boolean?
			Get
				Return _lockSlidesPushUpdates
			End Get
			Set
				' The requested value is filtered before it is stored, so the stored value may
				' differ from the one assigned.
				_lockSlidesPushUpdates = ComputeLockSlidesPushUpdates(Value)
				NotifyPropertiesChanged("LockSlidesPushUpdates", "InformationMessage")
				RaiseEvent ParametersChanged()
			End Set
		End Property

		Protected ReadOnly Property AreAnyLockableSlides As Boolean
			Get
				Return Slides.Any(Function(slide) IsLockableSlide(slide))
			End Get
		End Property

		Private ReadOnly Property AreAnyNotLockableSlides As Boolean
			Get
				Return Slides.Any(Function(slide) Not IsLockableSlide(slide))
			End Get
		End Property

		''' <summary>
		''' Order matters here. The slides must be built before select-all can touch them. Locked
		''' slides are forced selected after the lock state is computed. The counter is recomputed
		''' last, so it includes them.
		''' </summary>
		Public Sub New(slideRange As MsPowerPoint.SlideRange, libraryIndividualSlideEnabling As ILibraryIndividualSlideEnabling, _
		               titleSlideService As ITitleSlideService, officeVersionAllowsLocking As Boolean)
			_libraryIndividualSlideEnabling = libraryIndividualSlideEnabling
			_titleSlideService = titleSlideService
			_SlideRange = slideRange
			_OfficeVersionAllowsLocking = officeVersionAllowsLocking
			_Slides =
				slideRange.ToList().OrderBy(Function(s) s.SlideIndex).Select(AddressOf ToViewModel).ToList
			SelectAllChecked = True
			LinkDeckToSources = AreAnyLockedSlides OrElse AreAnyLinkeableSlides
			UpdateLockedSlidesValue()
			SetAllLockedSlideItemsToSelected()
			UpdateNumberOfSelectedSlides()
			_LinkToSource = If(Slides.Count = 1, Messages.LibraryV2.Publish.PublishWindow.LinkSlideToItsSource, _
				Messages.LibraryV2.Publish.PublishWindow.LinkSlideToTheirSources)
		End Sub

		''' <summary>
		''' If Office cannot lock and a value is already stored, the result is forced to False; a
		''' stored Nothing lets the first request through. Otherwise, when not publishing as a deck
		''' and some slide is locked, True is forced if False is requested or every slide is locked.
		''' For example, with one locked slide out of two, requesting False gives True. A Nothing
		''' request passes through unless every slide is locked.
		''' </summary>
		Private Function ComputeLockSlidesPushUpdates(requestedValue As Boolean?) As Boolean?
			If Not OfficeVersionAllowsLocking AndAlso _lockSlidesPushUpdates IsNot Nothing Then
				Return False
			Else
				If Not PublishAsDeck AndAlso AreAnyLockedSlides AndAlso (requestedValue = False OrElse AreAllSlidesLocked) _
					Then
					Return True
				Else
					Return requestedValue
				End If
			End If
		End Function

		Protected Function GetLinkeableSlideViewModels() As IEnumerable(Of SelectableSlideViewModel)
			Return Slides.Where(Function(slide) slide.IsIndividualSlideFromLibrary)
		End Function

		Private Sub SetAllSelectableSlidesSelectionTo(isSelected As Boolean)
			' Locked slides and non-library slides are left alone, so select-all never clears the
			' forced selection of locked slides.
			For Each selectableSlide In Slides.Where(Function(s) s.IsIndividualSlideFromLibrary AndAlso Not s.IsLocked)
				selectableSlide.IsSelected = isSelected
			Next
		End Sub

		Private Function ToViewModel(slide As MsPowerPoint.Slide) As SelectableSlideViewModel
			Dim selectableSlideViewModel = New SelectableSlideViewModel(slide)
			' Every selection change on a slide routes back here, keeping the select-all box, the
			' count and the link flag in step.
			AddHandler selectableSlideViewModel.IsSelectedChanged, AddressOf UpdateSelectAllChecked

			Return selectableSlideViewModel
		End Function

		''' <summary>
		''' Each assignment goes through the property, so ComputeLockSlidesPushUpdates can still
		''' override the value chosen here.
		''' </summary>
		Protected Sub UpdateLockedSlidesValue()
			If AreAllSlidesLocked Then
				LockSlidesPushUpdates = True
			ElseIf AreAnyLockedSlides Then
				LockSlidesPushUpdates = Nothing
			Else
				LockSlidesPushUpdates = False
			End If
		End Sub

		Private Sub SetAllLockedSlideItemsToSelected()
			For Each selectableSlide In Slides.Where(Function(s) s.IsLocked)
				selectableSlide.IsSelected = True
			Next
		End Sub

		Private Sub UpdateNumberOfSelectedSlides()
			_selectedSlidesOutOfSelectableSlides = Slides.Where(Function(s) s.IsSelected).Count()
		End Sub

		Private Sub UpdateSelectAllChecked(selectableSlide As SelectableSlideViewModel)
			' Written to the field, not the property, so recomputing the box does not push a new
			' selection onto the slides. Non-library slides count as satisfied.
			_selectAllChecked = Slides.All(Function(s) s.IsSelected OrElse Not s.IsIndividualSlideFromLibrary)
			UpdateNumberOfSelectedSlides()
			UnlinkDeckToSourcesIfNoSelectedSlide()
			NotifyPropertiesChanged("SelectAllChecked", "SelectedSlidesOutOfSelectableSlides")
			RaiseEvent ParametersChanged()
		End Sub

		Private Sub UnlinkDeckToSourcesIfNoSelectedSlide()
			' With zero selected slides, linking is switched off. Going through the setter also
			' recomputes the lock state and raises ParametersChanged.
			If _selectedSlidesOutOfSelectableSlides = 0 Then
				LinkDeckToSources = False
			End If
		End Sub

		Protected Function GetPublisherFromFactory(slidePublisherFactory As SlidePublisherFactory, presentation As MsPowerPoint.Presentation) _
			As IPublisherWithParameters
			Dim pptApp = Engine.PowerPoint.Application

			' Only an explicit True chooses the locked publisher. Nothing, meaning mixed lock
			' states, and False both use the factory's plain publisher.
			If LockSlidesPushUpdates.GetValueOrDefault Then
				Return New LockedPresentationPublisher(presentation, pptApp, SlideRange, slidePublisherFactory)
			Else
				Return slidePublisherFactory.GetPublisher(presentation, SlideRange)
			End If
		End Function

		Protected Function WithTemporaryForbidLinkingLibraryIndividualSlides(slidePublisherFactory As SlidePublisherFactory, _
		                                                                     activePresentation As MsPowerPoint.Presentation) _
			As IPublisherWithParameters
			' LINQ defers this query, so the unselected library slides are found when the
			' decorator enumerates it, not at this point.
			Dim slidesForbiddenToBeLinked = Slides.Where(Function(s) Not s.IsSelected AndAlso s.IsIndividualSlideFromLibrary)
			Dim publisher = GetPublisherFromFactory(slidePublisherFactory, activePresentation)
			Return New WithTemporaryForbidLinkingLibraryIndividualSlides(publisher, slidesForbiddenToBeLinked, _
				_libraryIndividualSlideEnabling)
		End Function

		''' <summary>
		''' Agenda slides, section and subsection dividers, and slides the title-slide service
		''' recognises are never lockable.
		''' </summary>
		Protected Function IsLockableSlide(selectableSlideViewModel As SelectableSlideViewModel) As Boolean
			Dim slide = selectableSlideViewModel.Slide
			Return Not slide.IsAgendaSlideOrSectionOrSubsectionDivider AndAlso Not _titleSlideService.IsTitleSlide(slide)
		End Function
	End Class
End Namespace
