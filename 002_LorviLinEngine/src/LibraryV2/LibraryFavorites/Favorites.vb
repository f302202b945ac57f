' Keeps favorite item identifiers grouped by library path, forming the object that
' FavoritesRepository saves to and loads from JSON. The dictionary is keyed case-insensitively, so
' paths that differ only in letter case map to the same group, and the two query methods only read
' it.
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Serialization

Namespace LibraryV2.LibraryFavorites
<SerializedInAttribute("FavoritesRepository", Method.Constructor, "Favorite library cache")>
Public Class Favorites
    Inherits ConfigurationVersionDTO
    Implements IFavorites

    Public Property LibraryPaths As Dictionary(Of String, List(Of FavoriteDto)) Implements IFavorites.LibraryPaths

    Public Sub New()
        MinimumLorviLinVersion = "0.0.0.0"
        LibraryPaths = New Dictionary(Of String, List(Of FavoriteDto))(StringComparer.OrdinalIgnoreCase)
    End Sub

    Public Function ContainsFavorite(id As String, libraryPath As String) As Boolean Implements IFavorites.ContainsFavorite
        ' AndAlso checks the key first, so an unknown path returns False instead of throwing from
        ' the indexer.
        Return LibraryPaths.ContainsKey(libraryPath) AndAlso LibraryPaths(libraryPath).Any(Function(f) f.ItemId = id)
    End Function

    Public Function GetAllFavoriteIds() As IEnumerable(Of String) Implements IFavorites.GetAllFavoriteIds
        ' Flattens every path's list into one lazy sequence, so an id stored under two paths
        ' appears twice.
        Return LibraryPaths.SelectMany(
            Function(libraryPath) libraryPath.Value.Select(Function(f) f.ItemId))
    End Function
End Class
End Namespace
