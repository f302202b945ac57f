' Specialises the publish parameters for replacing a stored library item. The item being replaced
' is found by matching each slide's library information against the cached stored item's Id. Link
' and lock availability ignore that target slide. A stored single slide is taken out of the
' selection, and when one individual slide replaces another, the lock choice is copied from the
' stored item. GetPublisher picks the plain or the linked replacer factory from the link flag.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Language
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.PowerPoint.TOCV3.Objects.TitleSlide
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck.ViewModels
	Public Class ParametersForReplaceViewModel
		Inherits ParametersForPublishViewModelBase

		Private ReadOnly _slidesReplacer As SlidePublisherFactory
		Private ReadOnly _linkedSlideReplacer As SlidePublisherFactory

		Private ReadOnly _cachedItem As ICache(Of IStoredSlideDeck)

		Public Overrides ReadOnly Property LockCheckBoxLabel As String = Messages.LibraryV2.Publish.PublishWindow.LockSlidesPushUpdates

		''' <summary>
		''' Same rule as the base, but the target slide is ignored, so a locked or linkable target
		''' on its own neither blocks nor enables linking.
		''' </summary>
		Public Overrides ReadOnly Property CanLink As Boolean
			Get
				Return Not HasAnyLockedSlideExceptTarget() AndAlso HasAnyLinkableSlideExceptTarget()
			End Get
		End Property

		Public Overrides ReadOnly Property CanLock As Boolean
			Get

				If Not OfficeVersionAllowsLocking Then
					Return False
				End If

				' Locking needs all of these: exactly one slide in the range, that slide not
				' already locked, at least one lockable slide, and either nothing linkable or
				' linking turned off.
				Return _
					SlideRange.Count = 1 AndAlso Not SlideRange(1).IsLocked() AndAlso AreAnyLockableSlides _
						AndAlso
						(Not AreAnyLinkeableSlides OrElse Not LinkDeckToSources)
			End Get
		End Property

		Public Overrides Property PublishAsDeck As Boolean

		Public Sub New(slidesReplacer As SlidePublisherFactory, linkedSlideReplacer As SlidePublisherFactory, _
		               selectedSlides As MsPowerPoint.SlideRange, libraryIndividualSlideEnabling As LibraryIndividualSlideEnabling, _
		               cachedItem As ICache(Of IStoredSlideDeck), titleSlideService As ITitleSlideService, _
		               officeVersionAllowsLocking As Boolean)
			MyBase.New(selectedSlides, libraryIndividualSlideEnabling, titleSlideService, officeVersionAllowsLocking)

			' Set before LinkDeckToSources is reassigned below. That setter recomputes the lock
			' state, which reads PublishAsDeck.
			PublishAsDeck = Slides.Count > 1

			_slidesReplacer = slidesReplacer
			_linkedSlideReplacer = linkedSlideReplacer
			_cachedItem = cachedItem

			' Keeps the base decision only when a linkable slide other than the target exists. In
			' addition, either some slide must be locked or the stored item must be more than a
			' single slide.
			LinkDeckToSources =
				LinkDeckToSources AndAlso HasAnyLinkableSlideExceptTarget() _
					AndAlso
					(AreAnyLockedSlides OrElse Not _cachedItem.StoredItem.IsSingleSlide())

			ForbidCurrentIndividualSlideFromBeingLinked()

			' When one slide replaces a stored single slide, the lock follows the stored deck's
			' lock state, but only if that slide is lockable.
			If IsReplacingIndividualSlideWithIndividualSlide() Then

				LockSlidesPushUpdates = IsLockableSlide(Slides.First()) AndAlso _cachedItem.StoredItem.IsLockedDeck()
			End If
		End Sub

		''' <summary>
		''' When the stored item is a single slide, its own slide in the range is deselected and
		''' made unselectable. It then drops out of the selected count and cannot be reselected.
		''' </summary>
		Private Sub ForbidCurrentIndividualSlideFromBeingLinked()
			If Not _cachedItem.StoredItem.IsSingleSlide() Then
				Return
			End If

			Dim slide = Slides.FirstOrDefault(AddressOf IsCurrentItem)

			If slide Is Nothing Then
				Return
			End If

			slide.IsSelected = False
			slide.CanBeSelected = False
		End Sub

		Private Function HasAnyLockedSlideExceptTarget() As Boolean
			Return GetLockedSlides().Any(Function(slide) Not IsCurrentItem(slide))
		End Function

		Private Function HasAnyLinkableSlideExceptTarget() As Boolean
			Return _
				GetLinkeableSlideViewModels().Any(Function(slide) Not IsCurrentItem(slide))
		End Function

		Private Function IsReplacingIndividualSlideWithIndividualSlide() As Boolean
			Return Not PublishAsDeck AndAlso _cachedItem.StoredItem.IsSingleSlide()
		End Function

		''' <summary>
		''' A slide without library information is never the target.
		''' </summary>
		Private Function IsCurrentItem(slide As SelectableSlideViewModel) As Boolean
			Dim libraryInformation = LibrarySlideInfo.GetInformation(slide.Slide)
			Return libraryInformation IsNot Nothing AndAlso libraryInformation.StoredItemId = _cachedItem.StoredItem.Id
		End Function

		''' <summary>
		''' Without linking, the plain replacer is used. With linking, the linked replacer is
		''' wrapped so unselected library slides stay unlinked. In both cases, a True lock choice
		''' swaps in the locked publisher.
		''' </summary>
		Friend Function GetPublisher() As IPublisherWithParameters
			Dim activePresentation = Engine.PowerPoint.Application.TryGetActivePresentation()
			If Not LinkDeckToSources Then
				Return GetPublisherFromFactory(_slidesReplacer, activePresentation)
			Else
				Return WithTemporaryForbidLinkingLibraryIndividualSlides(_linkedSlideReplacer, activePresentation)
			End If
		End Function
	End Class
End Namespace
