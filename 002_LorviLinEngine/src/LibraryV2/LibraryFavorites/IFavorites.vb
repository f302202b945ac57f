' Favorites keyed by library path to FavoriteDto lists, with id-and-path lookup and all ids
' listed.
Namespace LibraryV2.LibraryFavorites
    Public Interface IFavorites
        Property LibraryPaths() As Dictionary(Of String, List(Of FavoriteDto))

        Function ContainsFavorite(id As String, libraryPath As String) As Boolean

        Function GetAllFavoriteIds() As IEnumerable(Of String)
    End Interface
End Namespace
