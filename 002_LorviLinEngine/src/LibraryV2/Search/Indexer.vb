' Keeps a Lucene index in step with cached storage units through one IndexWriter, opened at
' construction and held until Dispose. Each item becomes a document keyed by its IndexId. A deck
' adds one document per sub-item, all sharing the deck's IndexId, plus one for the deck itself.
' Updates delete by IndexId before adding, so re-indexing replaces documents rather than
' duplicating them. Deletions and additions wait in the writer until Save commits them, and only
' one Indexer can hold the writer lock on a given index folder.
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports Lucene.Net.Documents
Imports Lucene.Net.Index
Imports Lucene.Net.Search
Imports Lucene.Net.Util

Namespace LibraryV2.Search

    Friend Class Indexer
        Implements IDisposable

        Private ReadOnly _configuration As Configuration

        Private ReadOnly _writer As IndexWriter

        ''' <summary>
        ''' Field values for one document; ItemText and ItemIndex stay Nothing unless set, and
        ''' GetDocument then leaves those fields out.
        ''' </summary>
        Private Class DocumentFields

            Public ReadOnly Property IndexId As String

            Public ReadOnly Property ItemName As String

            Public ReadOnly Property StorageUnitName As String

            Public ReadOnly Property FolderPath As String

            Public Property ItemText As String

            Public Property ItemIndex As String

            Public Sub New(ByVal indexId As String, ByVal itemName As String, ByVal storageUnitFilename As String, ByVal storageUnitRelativePath As String)
                Me.IndexId = indexId
                Me.ItemName = itemName
                ' For a file name "a.txt" and relative path "x/a.txt", StorageUnitName becomes "a"
                ' and FolderPath becomes "x/".
                Me.StorageUnitName = IO.Path.GetFileNameWithoutExtension(storageUnitFilename)
                Me.FolderPath = storageUnitRelativePath.Replace(storageUnitFilename, String.Empty)
            End Sub

        End Class


        Public Sub New(ByVal indexParentFolder As IO.DirectoryInfo)
            _configuration = New Configuration(indexParentFolder)
            _writer = _configuration.GetIndexWriter()
        End Sub


        ''' <summary>
        ''' Exceptions are logged and reported as False. Deletions and additions buffered before the
        ''' failure are not undone here, and the next Save commits them.
        ''' </summary>
        Public Function TryUpdate(ByVal cachedStorageUnit As ICachedStorageUnit) As Boolean
            Try
                Update(cachedStorageUnit)
                Return True
            Catch ex As Exception
                Log.Error($"Could not update index for {cachedStorageUnit.DistantPath}", ex)
                Return False
            End Try
        End Function


        Public Sub Remove(ByVal cachedStorageUnit As ICachedStorageUnit)
            For Each cache As ICache(Of IStoredItem) In cachedStorageUnit.CachedItems
                Remove(cache.IndexId)
            Next
        End Sub


        ''' <summary>
        ''' Drops every document, dummy ones included, once Save commits.
        ''' </summary>
        Public Sub RemoveAll()
            _writer.DeleteAll()
        End Sub


        Public Sub Save()
            _writer.Commit()
        End Sub


        ''' <summary>
        ''' The writer is closed first, releasing its lock while the configuration's directory is
        ''' still open.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _writer.Dispose()
            _configuration.Dispose()
        End Sub


        Private Sub Update(ByVal cachedStorageUnit As ICachedStorageUnit)

            ' A dummy unit's item documents are removed, and one document is added that carries
            ' only its folder path and an Id equal to its distant path.
            If cachedStorageUnit.IsDummy Then
                Remove(cachedStorageUnit)
                AddDummy(cachedStorageUnit)
            End If

            ' Deleting by IndexId before adding makes repeated updates idempotent. For a deck,
            ' that single delete also clears all its sub-item documents, which share the same Id.
            For Each cache As ICache(Of IStoredItem) In cachedStorageUnit.CachedItems
                Remove(cache.IndexId)
                Add(cache)
            Next
        End Sub


        Private Sub Remove(ByVal storedItemId As String)
            ' The Id field is not analyzed, so this term matches only documents whose Id equals
            ' the whole string exactly.
            Dim query = New TermQuery(New Term(Configuration.IdFieldName, storedItemId))
            _writer.DeleteDocuments(query)
        End Sub


        Private Sub AddDummy(ByVal cachedStorageUnit As ICachedStorageUnit)
            Dim document As New Document
            Dim storageUnitName As String = cachedStorageUnit.Name
            Dim storageUnitRelativePath As String = GetStorageUnitRelativePath(cachedStorageUnit)
            ' Removing the unit name from its relative path leaves the containing folder, the same
            ' way DocumentFields derives FolderPath.
            Dim folderPath As String = storageUnitRelativePath.Replace(storageUnitName, String.Empty)
            document.Add(New Field(Configuration.FolderPathFieldName, folderPath, Field.Store.YES, Field.Index.ANALYZED) With {.Boost = 0.1F})
            document.Add(New Field(Configuration.IdFieldName, cachedStorageUnit.DistantPath.PathAsString, Field.Store.YES, Field.Index.NOT_ANALYZED))
            _writer.AddDocument(document)
        End Sub


        Private Sub Add(ByVal cache As ICache(Of IStoredItem))
            Dim storageUnitRelativePath As String = GetStorageUnitRelativePath(cache)
            Dim documentFields = New DocumentFields(cache.IndexId, cache.StoredItem.NameEvenIfEmpty, cache.CachedStorageUnit.Name, storageUnitRelativePath)
            ' A deck first gets one document per sub-item, then its own document with no Text
            ' field. Any other item gets its text, or an empty string, as Text.
            Dim deck = TryCast(cache, ICache(Of IStoredItemDeck(Of IStoredItem)))
            If deck IsNot Nothing Then
                AddItemsFromDeck(deck, storageUnitRelativePath)
            Else
                documentFields.ItemText = If(cache.StoredItem.Text, String.Empty)
            End If
            AddDocument(documentFields, False)
        End Sub


        Private Shared Function GetStorageUnitRelativePath(ByVal cache As ICache(Of IStoredItem)) As String
            Return GetStorageUnitRelativePath(cache.CachedStorageUnit)
        End Function


        Private Shared Function GetStorageUnitRelativePath(ByVal cachedStorageUnit As ICachedStorageUnit) As String
            ' Making the path relative to the library root means FolderPath holds only the part
            ' below that root.
            Dim storageUnitPath As StructuredPath = cachedStorageUnit.DistantPath
            Dim libraryPath As StructuredPath = cachedStorageUnit.LibraryRoot.Path
            Return storageUnitPath.RelativePathFrom(libraryPath).PathAsString
        End Function


        Private Sub AddItemsFromDeck(ByVal cache As ICache(Of IStoredItemDeck(Of IStoredItem)), ByVal storageUnitRelativePath As String)
            ' Positions count from zero in SubItems order, so the third sub-item is stored with
            ' ItemIndex "2".
            Dim itemIndex As Integer = 0
            For Each subItem In cache.StoredItem.SubItems
                AddItemFromDeck(cache.IndexId, subItem, itemIndex, cache.CachedStorageUnit.Name, storageUnitRelativePath)
                itemIndex += 1
            Next
        End Sub


        Private Sub AddItemFromDeck(ByVal indexId As String, ByVal storedItem As IStoredItem, ByVal itemIndex As Integer, ByVal storageUnitFilename As String, ByVal storageUnitRelativePath As String)
            Dim documentFields = New DocumentFields(indexId, storedItem.NameEvenIfEmpty, storageUnitFilename, storageUnitRelativePath) With {.ItemText = If(storedItem.Text, String.Empty), .ItemIndex = itemIndex.ToString()}
            AddDocument(documentFields, True)
        End Sub


        Private Sub AddDocument(ByVal documentFields As DocumentFields, ByVal isDeckSubItem As Boolean)
            Dim document As Document = GetDocument(documentFields, isDeckSubItem)
            _writer.AddDocument(document)
        End Sub


        Private Shared Function GetDocument(ByVal documentFields As DocumentFields, ByVal isDeckSubItem As Boolean) As Document
            Dim document As New Document
            document.Add(New Field(Configuration.IdFieldName, documentFields.IndexId, Field.Store.YES, Field.Index.NOT_ANALYZED))
            ' Boosts rank matches by field: Name at 1 for items and 0.9 for deck sub-items, Text
            ' 0.5, storage unit name 0.2, folder path 0.1. A name hit therefore outweighs the same
            ' hit in text or location.
            document.Add(New Field(Configuration.NameFieldName, documentFields.ItemName, Field.Store.YES, Field.Index.ANALYZED) With {.Boost = GetPenalty(isDeckSubItem)})
            If documentFields.ItemText IsNot Nothing Then
                document.Add(New Field(Configuration.TextFieldName, documentFields.ItemText, Field.Store.YES, Field.Index.ANALYZED) With {.Boost = 0.5F})
            End If
            If documentFields.ItemIndex IsNot Nothing Then
                document.Add(New Field(Configuration.ItemIndexFieldName, documentFields.ItemIndex, Field.Store.YES, Field.Index.NOT_ANALYZED))
            End If
            document.Add(New Field(Configuration.StorageUnitNameFieldName, documentFields.StorageUnitName, Field.Store.YES, Field.Index.ANALYZED) With {.Boost = 0.2F})
            document.Add(New Field(Configuration.FolderPathFieldName, documentFields.FolderPath, Field.Store.YES, Field.Index.ANALYZED) With {.Boost = 0.1F})
            Return document
        End Function


        Private Shared Function GetPenalty(ByVal isDeckSubItem As Boolean) As Decimal
            If isDeckSubItem Then Return 0.9D
            Return 1D
        End Function

    End Class

End Namespace
