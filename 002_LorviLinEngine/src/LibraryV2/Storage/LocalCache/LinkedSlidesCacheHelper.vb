' Finds cached slide decks whose slides link to given stored items. Only "individual" items count
' as link targets: ids whose cached deck has exactly one sub item. AreSlidesReferencedInOtherDecks
' answers yes or no over the decks of every library root. GetSlideDecksReferencing returns the
' referencing items from the whole local cache content. The Build overloads resolve any missing
' dependency from the Ninject kernel.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Suggestions
Imports LorviLin.Engine.Tools.NinjectHelpers

Namespace LibraryV2.Storage.LocalCache
Public Class LinkedSlidesCacheHelper
    Private ReadOnly _libraryRootsController As ILibraryRootsController
    Private ReadOnly _localCache As ILocalCache

    Friend Sub New(libraryRootsController As ILibraryRootsController, localCache As ILocalCache)
        _libraryRootsController = libraryRootsController
        _localCache = localCache
    End Sub

    Public Shared Function Build() As LinkedSlidesCacheHelper
        Return New LinkedSlidesCacheHelper(
            NinjectKernel.Get(Of ILibraryRootsController)(),
            NinjectKernel.Get(Of ILocalCache)())
    End Function
    Public Shared Function Build(localCache As ILocalCache) As LinkedSlidesCacheHelper
        Return New LinkedSlidesCacheHelper(
            NinjectKernel.Get(Of ILibraryRootsController)(),
            localCache)
    End Function

    ''' <summary>
    ''' Looks the id up among cached slide decks. An unknown id gives the default value, Nothing.
    ''' </summary>
    Public Function GetElement(storedItemId As String) As ICache(Of IStoredSlideDeck)
        Return _localCache.GetElementsById(Of IStoredSlideDeck)() _
            .GetValueOrDefault(
                storedItemId)
    End Function

    ''' <summary>
    ''' Example: ids {A, B}, where A's cached deck has one slide and B's has three. Only A becomes a
    ''' target. Decks A and B themselves are skipped, and the result is True if any other deck holds
    ''' a slide linked to A. A slide linked to B does not count.
    ''' </summary>
    Public Function AreSlidesReferencedInOtherDecks(storedSlideIds As IEnumerable(Of String)) As Boolean
        Dim storedSlideIds_Hash As HashSet(Of String) = _
            storedSlideIds.ToHashSet
        Dim individualSlidesId As HashSet(Of String) = _
            storedSlideIds_Hash _
                .Where(AddressOf IsIndividualItem) _
                .ToHashSet
        Dim storedSlides As IEnumerable(Of IStoredSlide) = _
            GetSlideDecksInCacheExcept(storedSlideIds_Hash) _
                .SelectMany(Function(d) d.SubItems) _
                .OfType(Of IStoredSlide)
        Return storedSlides.Any(Function(unit) References(unit, individualSlidesId))
    End Function

    ''' <summary>
    ''' The query is lazy, so it reads _localCache.Content when enumerated, not when this method
    ''' returns. Unlike AreSlidesReferencedInOtherDecks, it skips items in a suggestions library and
    ''' excludes only decks whose id is an individual target, not every input id.
    ''' </summary>
    Public Function GetSlideDecksReferencing(storedSlideIds As IEnumerable(Of String)) As IEnumerable(Of ICache(Of IStoredItem))
        Dim storedSlideIds_Hash As HashSet(Of String) = _
            storedSlideIds.ToHashSet
        Dim individualSlidesId As HashSet(Of String) = _
            storedSlideIds_Hash _
                .Where(AddressOf IsIndividualItem) _
                .ToHashSet

        Dim cachedItems As AsyncObservableCollection(Of ICachedStorageUnit) = _
            _localCache.Content
        Return cachedItems.SelectMany(Function(storageUnit) storageUnit.CachedItems) _
            .Where(Function(cachedItem) _
                   (Not IsCachedItemInSuggestionsLibrary(cachedItem)) AndAlso
                   CachedItemReferences(cachedItem, individualSlidesId))
    End Function

    Private Function IsCachedItemInSuggestionsLibrary(cachedItem As ICache(Of IStoredItem)) As Boolean
        Return cachedItem.CachedStorageUnit.LibraryRoot.IsSuggestionsLibrary
    End Function

    ''' <summary>
    ''' Items that are not slide decks never match. A deck that is itself one of the targets is
    ''' excluded, so a single-slide deck does not count as referencing itself.
    ''' </summary>
    Private Shared Function CachedItemReferences(cachedItem As ICache(Of IStoredItem), individualSlidesId As HashSet(Of String)) As Boolean
        Dim deck As IStoredSlideDeck = TryCast(cachedItem.StoredItem, IStoredSlideDeck)
        Return deck IsNot Nothing AndAlso
               (Not individualSlidesId.Contains(deck.Id)) AndAlso
               deck.SubItems.Any(Function(slide) References(slide, individualSlidesId))
    End Function
    ''' <summary>
    ''' An id with no cached deck yields a null count through the null-conditional operator instead
    ''' of throwing.
    ''' </summary>
    Private Function IsIndividualItem(id As String) As Boolean
        Return (GetElement(id)?.StoredItem.SubItems.Count).Is(1)
    End Function

    ''' <summary>
    ''' Collects stored items across all library roots, then keeps only slide decks whose id is not
    ''' in ignoredIds.
    ''' </summary>
    Private Function GetSlideDecksInCacheExcept(ignoredIds As HashSet(Of String)) As IEnumerable(Of IStoredSlideDeck)
        Dim cachedStorageUnits As IEnumerable(Of ICachedStorageUnit) = _
            _libraryRootsController.GetLibraryRoots() _
                .SelectMany(Function(root) _localCache.GetCachedStorageUnits(root))
        Return cachedStorageUnits.SelectMany(Function(u) u.GetStoredItems()) _
            .OfType(Of IStoredSlideDeck)() _
            .Where(Function(deck) Not ignoredIds.Contains(deck.Id))
    End Function

    ''' <summary>
    ''' Slides without link information produce a Nothing id, which matches only if the set itself
    ''' contains Nothing.
    ''' </summary>
    Private Shared Function References(unit As IStoredSlide, storedSlideIds As HashSet(Of String)) As Boolean
        Return storedSlideIds.Contains(unit.LinkedSlideInformation?.StoredItemId)
    End Function
End Class
End Namespace
