Imports System.Xml.Linq
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Publish.WordPublisher
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Library
    ''' <summary>
    ''' A Word document through a library in a local folder: published there and brought into the
    ''' local cache by the synchronization, its content file ready to be inserted; made a favourite.
    ''' </summary>
    Public Class WordDocumentLibraryTests
        ''' <summary>A library's path is read lower-cased, as Windows allows: here it lies where no letter is upper-case.</summary>
        Private Shared Function NewFolder() As IO.DirectoryInfo
            Return IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), IO.Path.GetRandomFileName()))
        End Function

        ''' <summary>
        ''' Publishes a saved Word document to a folder library in the given folder and synchronizes
        ''' that library into a local cache there: the document and its cached item.
        ''' </summary>
        Private Shared Function PublishAndSynchronize(folder As IO.DirectoryInfo) As (Document As MsWord.Document, Cached As ICache(Of IStoredDocument))
            LorviLin.Common.Language.EngineMessages.LibraryV2Messages.SetTranslations("en")
            Dim libraryFolder = folder.CreateSubdirectory("library")
            Dim application As New MsWord.Application()
            Dim document = application.Documents.Add()
            document.Content.Text = "Quarterly report" & vbCr & "Sales grew." & vbCr
            document.SaveAs2(IO.Path.Combine(folder.FullName, "Report.docx"))
            Load(New WordAddIn.ThisAddIn(application), "Microsoft.Word.Document")

            ' The stored item as StoredDocumentFactory makes it, but for the thumbnail and page count, which need rendering.
            Dim stored As New StoredDocument(Guid.NewGuid().ToString(), "Report", document.Content.Text, "tester", Date.UtcNow, Guid.NewGuid().ToString(), {}, 1, New Tags())
            Dim publisher As New WordPublisher("Report", New FileSystemPath(libraryFolder.FullName))
            publisher.PublishAsync(WordPublisher.GetDocument(document), New List(Of IStoredItem) From {stored}, "Report").Wait()

            Dim root = LibraryRootFactory.Build("Team", libraryFolder.FullName, PathType.UNC)
            Dim localCache As New LocalCache(folder.CreateSubdirectory("cache"))
            Dim synchronizer As New LibrarySynchronizer(localCache, NinjectKernel.Get(Of ILibraryRootsController)())
            synchronizer.TrySynchronize({root})
            Return (document, localCache.GetElementsById(Of IStoredDocument)()(stored.Id))
        End Function

        <Fact>
        Public Sub ADocumentPublishedToAFolderLibraryIsSynchronizedIntoTheLocalCache()
            Dim folder = NewFolder()
            Try
                Dim library = PublishAndSynchronize(folder)

                Assert.Equal("Report", library.Cached.StoredItem.Name)
                Assert.Equal(library.Document.Content.Text, library.Document.Application.Documents.Add(library.Cached.CachedStorageUnit.GetContentFile().FullName).Content.Text)
            Finally
                folder.Delete(True)
            End Try
        End Sub

        <Fact>
        Public Sub AFavouriteIsKeptUnderItsLibraryUntilRemoved()
            Dim folder = NewFolder()
            Try
                Dim cached = PublishAndSynchronize(folder).Cached
                Dim favoritesFile = IO.Path.Combine(folder.FullName, "favorites.json")

                Call New FavoritesRepository(favoritesFile).AddToFavorites(cached)

                Dim read As New FavoritesRepository(favoritesFile)
                Assert.True(read.IsAFavorite(cached.StoredItem.Id))
                Assert.True(read.GetAllFavorites().ContainsFavorite(cached.StoredItem.Id, cached.CachedStorageUnit.LibraryRoot.Path.PathAsString))
                read.RemoveFromFavorites(cached)
                Assert.False(New FavoritesRepository(favoritesFile).IsAFavorite(cached.StoredItem.Id))
            Finally
                folder.Delete(True)
            End Try
        End Sub
    End Class
End Namespace
