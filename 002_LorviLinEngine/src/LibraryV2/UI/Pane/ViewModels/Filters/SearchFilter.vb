' Filters results by passing both tree-node and cached-item checks to the search results given at
' construction. A node or item is therefore included exactly when those results report it as a
' search result, with no type or tag filtering applied here.
Imports LorviLin.Engine.LibraryV2.UI.Tree
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel
Imports LorviLin.Engine.LibraryV2.Search
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Namespace LibraryV2.UI.Pane.ViewModels.Filters
Public Class SearchFilter
    Implements IResultsFilter

    Private ReadOnly _searchResults As ISearchResults

    Public Sub New(searchResults As ISearchResults)
        _searchResults = searchResults
    End Sub

    Public Function IsIncluded(node As ITreeNode) As Boolean Implements IResultsFilter.IsIncluded
        Return _searchResults.IsSearchResult(node)
    End Function

    Public Function IsIncluded(cachedItem As ICache(Of IStoredItem)) As Boolean Implements IResultsFilter.IsIncluded
        Return _searchResults.IsSearchResult(cachedItem)
    End Function
End Class
End Namespace
