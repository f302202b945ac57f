' Finds suggestion slide decks in the local cache and keeps only those whose target item sits in a
' library root reported as accessible for admin. Units under the suggestions library root are
' flattened into their cached items. Each suggestion is then checked by locating the cached unit
' that holds its target item.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Suggestions

Namespace LibraryV2.Storage.LocalCache
    Public Class SuggestionsCacheHelper
        Implements ISuggestionsCacheHelper

        Private ReadOnly _localCache As ILocalCache
        Private ReadOnly _suggestionsLibraryRoot As LibraryRoots.ILibraryRoot

        Public Sub New(localCache As ILocalCache)
            _localCache = localCache
            ' The suggestions library root is built once per helper, so every query scans the same
            ' root.
            _suggestionsLibraryRoot = SuggestionsLibrary.Build().BuildLibraryRoot()
        End Sub

        Public Shared Function Build() As SuggestionsCacheHelper
            ' Resolves the local cache from the shared Ninject kernel instead of taking it as an
            ' argument.
            Return New SuggestionsCacheHelper(LorviLin.Engine.Tools.NinjectHelpers.NinjectKernel.Get(Of ILocalCache))
        End Function

        Public Function GetSuggestions(originalItemId As String) As IEnumerable(Of ICache(Of IStoredSuggestionSlideDeck))
            ' The admin check runs once, up front, for the single target, so a failing check
            ' returns an empty list without scanning the suggestions root.
            If Not IsUserAdminForItem(originalItemId) Then
                Return New List(Of ICache(Of IStoredSuggestionSlideDeck))
            End If

            Dim allSuggestionCaches = _localCache.GetCachedStorageUnits(_suggestionsLibraryRoot) _
                                                 .SelectMany(Function(u) u.CachedItems) _
                                                 .OfType(Of ICache(Of IStoredSuggestionSlideDeck))()

            ' The query is lazy and runs again each time the result is enumerated, so
            ' CountSuggestions reflects the cache at the moment it counts.
            Return allSuggestionCaches.Where(Function(cachedItem) cachedItem.StoredItem.SuggestionTargetId = originalItemId)
        End Function

        Public Function GetAllSuggestions() As IEnumerable(Of ICache(Of IStoredSuggestionSlideDeck)) Implements ISuggestionsCacheHelper.GetAllSuggestions
            Dim allSuggestionCaches = _localCache.GetCachedStorageUnits(_suggestionsLibraryRoot) _
                                                 .SelectMany(Function(u) u.CachedItems) _
                                                 .OfType(Of ICache(Of IStoredSuggestionSlideDeck))()

            Return allSuggestionCaches.Where(AddressOf IsUserAdminForSuggestionTarget)
        End Function

        Private Function IsUserAdminForSuggestionTarget(suggestion As ICache(Of IStoredSuggestionSlideDeck)) As Boolean
            Dim originalItemId = suggestion.StoredItem.SuggestionTargetId
            Return IsUserAdminForItem(originalItemId)
        End Function

        Private Function IsUserAdminForItem(suggestionTargetId As String) As Boolean
            Dim containingCache = _localCache.GetCachedStorageUnitContainingStoredItem(suggestionTargetId)
            ' A target that is not found in the local cache counts as not accessible for admin,
            ' which hides suggestions pointing at it.
            If containingCache Is Nothing Then
                Return False
            End If

            Return containingCache.LibraryRoot.Accessibility.GetAccessibility() = Common.Enums.AccessibilityType.AccessibleForAdmin
        End Function

        Public Function CountSuggestions(originalItemId As String) As Integer
            Return GetSuggestions(originalItemId).Count()
        End Function
    End Class
End Namespace
