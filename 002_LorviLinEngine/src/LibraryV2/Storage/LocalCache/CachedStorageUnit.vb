Imports System.IO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent.Deserialization

Namespace LibraryV2.Storage.LocalCache
    ''' <summary>
    ''' A library file extracted in its own cache folder (named after the unit Id): its stored
    ''' items, read from Content.json, each paired with this unit.
    ''' </summary>
    Friend Class CachedStorageUnit
        Implements ICachedStorageUnit

        Private ReadOnly _deserializer As IStoredContentDeserializer
        Private _content As IStoredContent

        Public ReadOnly Property Name As String Implements IStorageUnit.Name
        Public ReadOnly Property DistantPath As StructuredPath Implements IStorageUnit.DistantPath
        Public ReadOnly Property IsDummy As Boolean = False Implements IStorageUnit.IsDummy
        Public Property LibraryRoot As ILibraryRoot Implements ICachedStorageUnit.LibraryRoot
        Public Property ModificationDate As Date Implements ICachedStorageUnit.ModificationDate
        Public ReadOnly Property IsHidden As Boolean = False Implements ICachedStorageUnit.IsHidden
        Public ReadOnly Property Id As Guid Implements ICachedStorageUnit.Id
        Public ReadOnly Property NameWithoutExtension As String Implements ICachedStorageUnit.NameWithoutExtension
        Public ReadOnly Property LocalFolder As DirectoryInfo Implements ICachedStorageUnit.LocalFolder
        Public ReadOnly Property ParentFolderPath As StructuredPath Implements ICachedStorageUnit.ParentFolderPath
        Public ReadOnly Property CachedItems As IEnumerable(Of ICache(Of IStoredItem)) Implements ICachedStorageUnit.CachedItems
        Public ReadOnly Property LastEditor As String Implements ICachedStorageUnit.LastEditor

        Private Sub New(folder As DirectoryInfo, location As DistantFileInformation, deserializer As IStoredContentDeserializer, libraryRoot As ILibraryRoot)
            _deserializer = deserializer
            _content = deserializer.Deserialize(folder)
            LocalFolder = folder
            Id = Guid.Parse(folder.Name)
            DistantPath = location.StructuredPath
            Name = DistantPath.FileOrFolderName
            NameWithoutExtension = DistantPath.FileNameWithoutExtension()
            ParentFolderPath = DistantPath.Parent()
            ModificationDate = location.ModificationDate
            LastEditor = _content.LastEditor
            Me.LibraryRoot = libraryRoot
            CachedItems = _content.Items.Select(Function(item) CreateCachedItem(item)).ToList()
        End Sub

        ''' <summary>
        ''' The cached item is typed by the stored item's own class, so that it is an
        ''' ICache(Of IStoredSlideDeck), ICache(Of IStoredWorkbook)... as its item is.
        ''' </summary>
        Private Function CreateCachedItem(item As IStoredItem) As ICache(Of IStoredItem)
            Dim cachedItemType = GetType(CachedItem(Of )).MakeGenericType(item.GetType())
            Return DirectCast(Activator.CreateInstance(cachedItemType, Me, item), ICache(Of IStoredItem))
        End Function

        ''' <summary>
        ''' Nothing when the folder holds no readable content.
        ''' </summary>
        Public Shared Function TryBuild(folder As DirectoryInfo, location As DistantFileInformation, deserializer As IStoredContentDeserializer) As ICachedStorageUnit
            Try
                Dim libraryRoot = LibraryRootFactory.Build(String.Empty, location.LibraryRootUnexpandedPath, Common.SharePoint.DocumentLibrary.PathType.Relative)
                Return New CachedStorageUnit(folder, location, deserializer, libraryRoot)
            Catch ex As Exception
                Log.Error($"Could not read the cached content of ""{location?.DistantPath}"" in ""{folder?.FullName}""", ex)
                Return Nothing
            End Try
        End Function

        Public Sub Update(newModificationDate As Date) Implements ICachedStorageUnit.Update
            ModificationDate = newModificationDate
        End Sub

        ''' <summary>
        ''' The Office document published with the items ("Content.pptx", "Content.xlsx"...), beside
        ''' the Content.json that describes them.
        ''' </summary>
        Public Function GetContentFile() As FileInfo Implements ICachedStorageUnit.GetContentFile
            Return GetContentFiles().FirstOrDefault()
        End Function

        Public Function HasMultipleContentFiles() As Boolean Implements ICachedStorageUnit.HasMultipleContentFiles
            Return GetContentFiles().Count > 1
        End Function

        Private Function GetContentFiles() As List(Of FileInfo)
            Return LocalFolder.GetFiles("Content.*").Where(Function(file) Not file.Name.Equals(StoredContentDeserializer.MetadataFileName, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        Public Function GetStoredItems() As List(Of IStoredItem) Implements ICachedStorageUnit.GetStoredItems
            Return _content.Items.ToList()
        End Function

        Public Function GetStoredItem(storedItemId As String) As IStoredItem Implements ICachedStorageUnit.GetStoredItem
            Return _content.Items.FirstOrDefault(Function(item) item.Id = storedItemId)
        End Function
    End Class
End Namespace
