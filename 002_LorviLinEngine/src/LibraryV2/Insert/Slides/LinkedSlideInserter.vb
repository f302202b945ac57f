' Replaces slides just inserted from the library with fresh copies of the single-slide decks they
' are linked to. UpdateLinkedSlidesAsync goes through the inserted slides in order, pairs each
' with the stored slide at the same position, and awaits UpdateLinkedSlideAsync for each one in
' turn. A slide whose source deck is absent, holds more than one slide, or fails to insert is
' watermarked and flags the run, and that flag later triggers a single warning dialog. A
' successful replacement inserts the new slide through the supplied delegate, tags it, keeps its
' subsection markers and deletes the original. After the loop the number of updated slides is
' tracked and the range at the original positions is returned.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Insert.Slides
    Friend Class LinkedSlideInserter
        ''' <summary>
        ''' The caller supplies this to insert a cached deck into the presentation at the given
        ''' index; a Nothing result is treated as a failed insertion.
        ''' </summary>
        Public Delegate Function SlideInsertionAsyncDelegate(ByVal activePresentation As Presentation, ByVal cachedSlideDeck As ICache(Of IStoredSlideDeck), ByVal insertionIndex As Integer) As Task(Of SlideRange)

        ''' <summary>
        ''' Starts False and only AddWatermark sets it; once set, it stays set for the life of the
        ''' instance.
        ''' </summary>
        Private Property SomeLinksAreBroken As New Boolean

        Private ReadOnly _activePresentation As Presentation
        Private ReadOnly _insertedSlides As List(Of Slide)
        Private ReadOnly _storedSlides As IStoredSlide()
        Private ReadOnly _elementsById As Dictionary(Of String, ICache(Of IStoredSlideDeck))
        Private ReadOnly _slideInserter As SlideInsertionAsyncDelegate

        Private ReadOnly _firstIndex As Integer
        Private ReadOnly _numberOfSlides As Integer

        Public Sub New(ByVal activePresentation As Presentation, ByVal insertedSlides As List(Of Slide), ByVal storedSlides As IStoredSlide(), ByVal elementsById As Dictionary(Of String, ICache(Of IStoredSlideDeck)), ByVal slideInserter As SlideInsertionAsyncDelegate)
            _activePresentation = activePresentation
            _insertedSlides = insertedSlides
            _storedSlides = storedSlides
            _elementsById = elementsById
            _slideInserter = slideInserter

            ' First throws if insertedSlides is empty, so the list must hold at least one slide.
            _firstIndex = insertedSlides.First.SlideIndex
            _numberOfSlides = insertedSlides.Count
        End Sub

        Private Sub AddWatermark(ByVal watermarker As LinkedSlideWatermarker)
            watermarker.Mark()
            SomeLinksAreBroken = True
        End Sub

        Private Shared Sub TrackUpdates(ByVal updatedLinkedSlides As Integer)
            If updatedLinkedSlides > 0 Then
                Dim NewMetadata = New LinkedSlideMetadata(updatedLinkedSlides)
                StatsTracker.TrackSingleAction(LorviLinActions.LibrarySlideLinkUpdate, NewMetadata)
            End If
        End Sub

        Private Sub ShowWarningWindowIfLinksAreBroken()
            If SomeLinksAreBroken Then
                Dim Info = New InformationViewModel(Messages.LibraryV2.Insert.LinkedSlideSourceUnavailableWarning, Nothing, "OK", False, True, Nothing)
                Dim oInformationWindow = New InformationWindow(Info)
                oInformationWindow.SaferShowDialogWithOwner(Messages.LibraryV2.Insert.LinkedSlideSourceUnavailableWarning)
            End If
        End Sub

        Private Function GetSlideRange() As SlideRange
            ' Builds consecutive indices from the start captured in the constructor: for example,
            ' first index 5 and 3 slides gives 5, 6, 7. This relies on the replacements leaving
            ' the slide count and positions as they were.
            Return _activePresentation.Slides.Range(Enumerable.Range(_firstIndex, _numberOfSlides).ToArray())
        End Function

        Private Function GetElementToInsert(ByVal linkedSlideInformation As LibrarySlideInfo) As ICache(Of IStoredSlideDeck)
            Dim Key = linkedSlideInformation.StoredItemId
            Return _elementsById.GetValueOrDefault(Key, Nothing)
        End Function

        Public Async Function UpdateLinkedSlidesAsync() As Task(Of SlideRange)
            ' Slides are paired by position, so storedSlides must be at least as long as
            ' insertedSlides; UpdateLinkedSlideAsync skips any slide whose stored entry has no
            ' link information.
            Dim Slides = _insertedSlides.Select(Function(slide, i) (slide, _storedSlides(i).LinkedSlideInformation))
            Dim AccumulatedUpdatesCount = 0
            For Each Slide In Slides
                ' Each update is awaited before the next starts, so each insertion reads a slide
                ' index after the previous replacement has finished.
                Dim IsSlideUpdated As Boolean = Await UpdateLinkedSlideAsync(Slide.Item1, Slide.Item2)
                AccumulatedUpdatesCount += If(IsSlideUpdated, 1, 0)
            Next

            TrackUpdates(AccumulatedUpdatesCount)
            ShowWarningWindowIfLinksAreBroken()

            Return GetSlideRange()
        End Function

        Private Async Function UpdateLinkedSlideAsync(ByVal slide As Slide, ByVal linkedSlideInformation As LibrarySlideInfo) As Task(Of Boolean)
            If linkedSlideInformation Is Nothing Then
                Return False
            End If

            Dim CachedSlideDeck = GetElementToInsert(linkedSlideInformation)
            Dim LSWatermarker = New LinkedSlideWatermarker(slide, linkedSlideInformation)

            If CachedSlideDeck Is Nothing Then
                Log.Warning($"Linked slide '{linkedSlideInformation.SlideName}' missing from library. It was last seen in {linkedSlideInformation.LocationInLibV2}.")
                AddWatermark(LSWatermarker)
                Return False
            End If

            Dim LibrarySlideDeck = CachedSlideDeck.StoredItem
            If Not LibrarySlideDeck.IsSingleSlide() Then
                Log.Warning($"Linked slide '{linkedSlideInformation.SlideName}' is linked to a deck of {LibrarySlideDeck.SubItems.Count()} slides.")
                AddWatermark(LSWatermarker)
                Return False
            End If

            ' Inserts at the original slide's current index while the original is still present;
            ' the original is deleted only after tagging and marker handling.
            Dim NewSlide = Await _slideInserter(_activePresentation, CachedSlideDeck, slide.SlideIndex)

            If NewSlide Is Nothing Then
                Log.Error($"Failed to insert linked slide '{CachedSlideDeck.CachedStorageUnit.DistantPath}'")
                AddWatermark(LSWatermarker)
                Return False
            End If

            Log.Info($"Replaced linked slide '{slide.Name}' ({slide.SlideID}) by {NewSlide.Count} slides from slideDeck '{CachedSlideDeck.CachedStorageUnit.DistantPath}'")

            ' replace slide information by library slide information
            Dim librarySlideDeckName As String = LibrarySlideDeck.Name
            ' Describes the library deck rather than the old slide and uses a fresh Guid;
            ' TagLinkedSlides overwrites the index on each new slide.
            Dim CurrentSlideInfo = New LibrarySlideInfo(
                librarySlideDeckName,
                LibrarySlideDeck.LastEditor,
                LibrarySlideDeck.LastModificationDate,
                Guid.NewGuid(),
                1,
                LibrarySlideDeck.Id,
                CachedSlideDeck.CachedStorageUnit.DistantPath.PathAsString,
                True,
                ""
            )
            LinkedSlideTagger.TagLinkedSlides(NewSlide.ToList, CurrentSlideInfo)

            ' Needs the original slide, so it must run before the deletion below.
            Await SubsectionMarkersHandler.RetainLinkedDeckSubsectionMarkersAsync(NewSlide, slide)

            'delete initial slide
            slide.Delete()

            ' Counts as an update only when the library deck was modified after the edition date
            ' recorded on the old slide; an unchanged deck is still replaced, but the function
            ' returns False.
            Return linkedSlideInformation.EditionDate < LibrarySlideDeck.LastModificationDate
        End Function
    End Class
End Namespace
