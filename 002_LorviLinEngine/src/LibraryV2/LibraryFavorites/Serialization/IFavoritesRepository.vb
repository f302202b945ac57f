' Persists favorites: adds or removes cached library items, loads them as IFavorites, and tests
' one by id alone, without a library path.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.LibraryFavorites.Serialization
    Public Interface IFavoritesRepository

        Sub AddToFavorites(cache As ICache(Of IStoredItem))

        Sub RemoveFromFavorites(cache As ICache(Of IStoredItem))

        Function IsAFavorite(id As String) As Boolean

        Function GetAllFavorites() As IFavorites

    End Interface
End Namespace
