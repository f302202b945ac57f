' Finds slides whose library source deck was modified after the slide's recorded edition date, and
' returns one warning with a fixer for each. The cached slide decks are loaded once, from every
' library root through the local cache, and every lookup uses that snapshot until
' RefreshCachedSlideDecks reloads it. Check first tests each slide as an individual library slide,
' then tests the remaining slides through their linked-slide edition info, so a slide yields at
' most one warning. Each fixer gets the matched cached deck and whether the linked info was used.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Fixers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace PowerpointToolbox.SlideCheck.Checkers
Friend Class LibrarySlideV2OutdatedChecker
    Implements IChecker(Of PresentationLocation)

    ''' <summary>
    ''' Loads the cache snapshot right away through GetCachedSlideDecks.
    ''' </summary>
    Public Sub New(attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        Me.New(GetCachedSlideDecks(), attachedPopupWindowDisplayer)
    End Sub

    ''' <summary>
    ''' Keeps the supplied list as the snapshot without loading anything from the cache.
    ''' </summary>
    Friend Sub New(cachedLinkedDecks As List(Of ICache(Of IStoredSlideDeck)), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
        _cachedSlideDecks = cachedLinkedDecks
        _attachedPopupWindowDisplayer = attachedPopupWindowDisplayer
    End Sub

    ''' <summary>
    ''' Decks added or changed in the cache after construction are not seen until this is called.
    ''' </summary>
    Friend Sub RefreshCachedSlideDecks()
        _cachedSlideDecks = GetCachedSlideDecks()
    End Sub

    ''' <summary>
    ''' Gathers the cached storage units of every library root and keeps only the cached items that
    ''' are slide decks. Any exception is logged and an empty list is returned, so the checker then
    ''' reports no warnings instead of failing.
    ''' </summary>
    Private Shared Function GetCachedSlideDecks() As List(Of ICache(Of IStoredSlideDeck))

        Try
            Dim localCache As ILocalCache = NinjectHelpers.NinjectKernel.Get(Of ILocalCache)()

            Dim libraryRootsController As ILibraryRootsController = NinjectHelpers.NinjectKernel.Get(Of ILibraryRootsController)()
            Dim libraryRoots As IEnumerable(Of ILibraryRoot) = libraryRootsController.GetLibraryRoots()
            Dim storageUnits As IEnumerable(Of ICachedStorageUnit) = libraryRoots.SelectMany(Function(libraryRoot) localCache.GetCachedStorageUnits(libraryRoot))
            Dim cachedSlideDecks As IEnumerable(Of ICache(Of IStoredSlideDeck)) =
                storageUnits.SelectMany(Function(cachedStorageUnit) cachedStorageUnit.CachedItems.OfType(Of ICache(Of IStoredSlideDeck)))
            Return cachedSlideDecks.ToList()
        Catch ex As Exception
            Log.Error($"{NameOf(LibrarySlideV2OutdatedChecker)}: Could not retrieve the items", ex)
        End Try

        Return New List(Of ICache(Of IStoredSlideDeck))()
    End Function

    Public ReadOnly Property Name As String = NameOf(LibrarySlideV2OutdatedChecker) Implements IChecker(Of PresentationLocation).Name

    Public Function Check(presentation As PresentationLocation) As IEnumerable(Of IWarning(Of ILocation)) Implements IChecker(Of PresentationLocation).Check
        Return GetOutdatedSlides(presentation) _
            .Select(Function(t) CreateWarning(t.Item1, t.Item2)) _
            .ToList()
    End Function

    Private Function GetOutdatedSlides(presentation As PresentationLocation) As IEnumerable(Of (ISlideAdapter, LibrarySlideInfo))
        Dim allSlides As List(Of ISlideAdapter) = presentation.Presentation.AllSlides

        Dim outdatedSingleSlides As List(Of ISlideAdapter) = allSlides.Where(AddressOf IsOutdatedSingleSlide).ToList()

        ' Except removes slides already flagged as single, so a slide that is outdated both ways
        ' is reported once, as a single slide.
        Dim outdatedLinkedSlides As List(Of ISlideAdapter) = allSlides.Except(outdatedSingleSlides).Where(AddressOf IsOutdatedLinkedSlide).ToList()

        ' The flag chooses which edition info travels with each slide; single-slide results come
        ' before linked ones.
        Return GetSlidesWithLibrarySlideInfo(outdatedSingleSlides, False).Concat(GetSlidesWithLibrarySlideInfo(outdatedLinkedSlides, True))
    End Function

    Private Function GetSlidesWithLibrarySlideInfo(outdatedSingleSlides As List(Of ISlideAdapter), isSlideLinked As Boolean) As IEnumerable(Of (ISlideAdapter, LibrarySlideInfo))
        Return outdatedSingleSlides.Select(Function(s) (s, GetLibrarySlideInfo(s, isSlideLinked)))
    End Function

    ''' <summary>
    ''' Only slides marked as individual library slides whose deck is found in the snapshot can
    ''' qualify.
    ''' </summary>
    Private Function IsOutdatedSingleSlide(slide As ISlideAdapter) As Boolean
        If slide.EditionInfo Is Nothing Then
            Return False
        ElseIf Not slide.EditionInfo.IsIndividualSlide Then
            Return False
        End If

        Dim cachedIndividualSlideDeck = GetCorrespondingCachedSlideDeck(slide.EditionInfo)
        If cachedIndividualSlideDeck Is Nothing Then
            Return False
        End If

        Return ShouldDisplayOutdatedWarningForDeck(cachedIndividualSlideDeck, slide.EditionInfo)
    End Function

    ''' <summary>
    ''' EditionInfo must be present, but the lookup and the date comparison use
    ''' LinkedSlideEditionInfo.
    ''' </summary>
    Private Function IsOutdatedLinkedSlide(slide As ISlideAdapter) As Boolean
        If slide.EditionInfo Is Nothing Then
            Return False
        End If

        If slide.LinkedSlideEditionInfo Is Nothing Then
            Return False
        End If

        Dim cachedLinkedSlideDeck = GetCorrespondingCachedSlideDeck(slide.LinkedSlideEditionInfo)
        If cachedLinkedSlideDeck Is Nothing Then
            Return False
        End If

        Return ShouldDisplayOutdatedWarningForDeck(cachedLinkedSlideDeck, slide.LinkedSlideEditionInfo)
    End Function

    Private Shared Function GetLibrarySlideInfo(slide As ISlideAdapter, linkInfo As Boolean) As LibrarySlideInfo
        If linkInfo Then
            Return slide.LinkedSlideEditionInfo
        Else
            Return slide.EditionInfo
        End If
    End Function

    Private Function CreateWarning(slide As ISlideAdapter, slideInfo As LibrarySlideInfo) As IWarning(Of ILocation)
        ' Repeats the lookup done during the check; it finds the same deck as long as the snapshot
        ' has not been refreshed in between.
        Dim cachedSlideDeck As ICache(Of IStoredSlideDeck) = GetCorrespondingCachedSlideDeck(slideInfo)
        Dim slideLocation As New SlideLocation(slide)
        ' The fixer learns from the info itself whether it came from the linked-slide data.
        Dim fixer As New LibrarySlideV2OutdatedFixer(slideLocation, cachedSlideDeck, slideInfo.IsLinkedSlideInfo(), _attachedPopupWindowDisplayer)
        Return New LibrarySlideV2OutdatedWarning(slideLocation, fixer)
    End Function

    ''' <summary>
    ''' Exactly one deck with the stored item id is returned directly. With zero or several id
    ''' matches, the storage unit's distant path must equal LocationInLibV2; SingleOrDefault throws
    ''' if more than one deck shares both id and path, and no match logs an error and returns
    ''' Nothing.
    ''' </summary>
    Private Function GetCorrespondingCachedSlideDeck(librarySlideInfo As LibrarySlideInfo) As ICache(Of IStoredSlideDeck)

        Dim cachedSingleSlideDecks As ICache(Of IStoredSlideDeck)() = _cachedSlideDecks.Where(Function(cachedSlideDeck) cachedSlideDeck.StoredItem.Id = librarySlideInfo.StoredItemId).ToArray()
        If cachedSingleSlideDecks.Count = 1 Then
            Return cachedSingleSlideDecks.Single()
        End If

        Dim foundCachedSlideDeck = cachedSingleSlideDecks.SingleOrDefault(Function(cachedItem) cachedItem.CachedStorageUnit.DistantPath.PathAsString = librarySlideInfo.LocationInLibV2)
        If foundCachedSlideDeck Is Nothing Then
            Log.[Error]($"{NameOf(LibrarySlideV2OutdatedChecker)}: Could not find original library slide location", Nothing)
        End If
        Return foundCachedSlideDeck
    End Function

    ''' <summary>
    ''' Warns only when the deck asks for notifications, the slide has an edition date, and the deck
    ''' changed strictly later. Example: deck modified at 10:05 and slide edited at 10:00 gives
    ''' True; equal times give False.
    ''' </summary>
    Private Shared Function ShouldDisplayOutdatedWarningForDeck(cachedIndividualSlideDeck As ICache(Of IStoredSlideDeck), librarySlideInfo As LibrarySlideInfo) As Boolean

        ' A missing info or a missing edition date means no warning.
        Dim lastSlideEditionDate = librarySlideInfo?.EditionDate
        Dim linkedDeck = cachedIndividualSlideDeck.StoredItem

        Return linkedDeck.NotifyWhenOutdated AndAlso lastSlideEditionDate IsNot Nothing AndAlso linkedDeck.LastModificationDate > lastSlideEditionDate.Value
    End Function

    ''' <summary>
    ''' Not ReadOnly because RefreshCachedSlideDecks replaces the whole list.
    ''' </summary>
    Private _cachedSlideDecks As List(Of ICache(Of IStoredSlideDeck))
    ReadOnly _attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer
End Class
End Namespace
