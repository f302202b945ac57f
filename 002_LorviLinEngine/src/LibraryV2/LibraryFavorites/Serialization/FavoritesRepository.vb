' Persists the user's favorite items as a JSON file and offers add, remove and lookup over them.
' The Favorites property loads the file on first access and caches the result in _favorites, so
' every public member works on that same in-memory object. Add and remove change it and then
' rewrite the whole file. A missing file, or a load that returns Nothing, yields an empty
' Favorites that is written only when an add or remove actually changes something.
Imports System.IO
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.LibraryFavorites.Serialization
    Public Class FavoritesRepository
        Implements IFavoritesRepository
        Private Const FileName = "Favorites_PowerPoint.json"
        Private ReadOnly _directoryPath As String
        Private Property FavoritesFilePath As String
        Private _favorites As IFavorites

        ''' <summary>
        ''' Loaded once and then reused, so this instance does not see later changes made to the
        ''' file on disk.
        ''' </summary>
        Private ReadOnly Property Favorites As IFavorites
            Get
                If _favorites Is Nothing Then _favorites = LoadJsonFavorites()
                Return _favorites
            End Get
        End Property

        Public Sub New()
            _directoryPath = Path.Combine(LorviLin.Common.Config.FileSystem.LorviLinUserFolder.FullName, "Content")
            FavoritesFilePath = Path.Combine(_directoryPath, FileName)

            FavoritesFilePath = Path.Combine(_directoryPath, FileName)
        End Sub

        ''' <summary>
        ''' The default location is built and then replaced by filePath, so only _directoryPath
        ''' keeps the user-folder value.
        ''' </summary>
        Public Sub New(filePath As String)
            _directoryPath = Path.Combine(LorviLin.Common.Config.FileSystem.LorviLinUserFolder.FullName, "Content")
            FavoritesFilePath = Path.Combine(_directoryPath, FileName)
            FavoritesFilePath = filePath
        End Sub

        Public Sub AddToFavorites(cache As ICache(Of IStoredItem)) Implements IFavoritesRepository.AddToFavorites
            ' The cache's library root path becomes the dictionary key that groups this item.
            Dim libraryPath = cache.CachedStorageUnit.LibraryRoot.Path.PathAsString
            Dim id = cache.StoredItem.Id

            ' Adding an id that is already present returns early without writing the file.
            If Favorites.ContainsFavorite(id, libraryPath) Then Return

            If Not Favorites.LibraryPaths.ContainsKey(libraryPath) Then Favorites.LibraryPaths.Add(libraryPath, New List(Of FavoriteDto))

            Favorites.LibraryPaths(libraryPath).Add(New FavoriteDto(id))

            Call Serialize(Favorites)
        End Sub

        Public Sub RemoveFromFavorites(cache As ICache(Of IStoredItem)) Implements IFavoritesRepository.RemoveFromFavorites
            Dim libraryPath = cache.CachedStorageUnit.LibraryRoot.Path.PathAsString
            Dim id = cache.StoredItem.Id

            ' Removing an item that is not a favorite does nothing and leaves the file untouched.
            If Not Favorites.ContainsFavorite(id, libraryPath) Then Return

            Call Favorites.LibraryPaths(libraryPath).RemoveAll(Function(i) i.ItemId = id)

            ' Drops the path key once its list is empty, so the saved JSON keeps no empty groups.
            If Not Favorites.LibraryPaths(libraryPath).Any() Then
                Call Favorites.LibraryPaths.Remove(libraryPath)
            End If

            Call Serialize(Favorites)
        End Sub

        Public Function IsAFavorite(id As String) As Boolean Implements IFavoritesRepository.IsAFavorite
            ' Matches the id under any library path, while ContainsFavorite needs both the id and
            ' the path.
            Return Favorites.GetAllFavoriteIds.Contains(id)
        End Function

        Public Function GetAllFavorites() As IFavorites Implements IFavoritesRepository.GetAllFavorites
            Return Favorites
        End Function

        Private Function LoadJsonFavorites() As IFavorites
            If Not File.Exists(FavoritesFilePath) Then Return New Favorites()

            Dim deserializedFavorites = Deserialize()
            Return If(deserializedFavorites, New Favorites())
        End Function

        Private Sub Serialize(newFavorites As IFavorites)
            Dim jsonFileSerializer As New JsonFileSerializationService()
            jsonFileSerializer.SaveTo(Of IFavorites)(newFavorites, FavoritesFilePath)
        End Sub

        Private Function Deserialize() As IFavorites
            Dim jsonFileSerializer As New JsonFileSerializationService()
            ' Loads into the concrete Favorites class, because the interface type cannot be
            ' instantiated by the deserializer.
            Return jsonFileSerializer.LoadFrom(Of Favorites)(FavoritesFilePath)
        End Function
    End Class
End Namespace
