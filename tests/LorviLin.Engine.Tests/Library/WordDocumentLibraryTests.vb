Imports System.Xml.Linq
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Publish.WordPublisher
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports Microsoft.Office.Tools
Imports Xunit
Imports MsWord = Microsoft.Office.Interop.Word

Namespace Library
    ''' <summary>
    ''' A Word document through a library in a local folder: published there and brought into the
    ''' local cache by the synchronization, its content file ready to be inserted.
    ''' </summary>
    Public Class WordDocumentLibraryTests
        <Fact>
        Public Sub ADocumentPublishedToAFolderLibraryIsSynchronizedIntoTheLocalCache()
            ' A library's path is read lower-cased, as Windows allows: here it lies where no letter is upper-case.
            Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), IO.Path.GetRandomFileName()))
            Try
                LorviLin.Common.Language.EngineMessages.LibraryV2Messages.SetTranslations("en")
                Dim libraryFolder = folder.CreateSubdirectory("library")
                Dim application As New MsWord.Application()
                Dim document = application.Documents.Add()
                document.Content.Text = "Quarterly report" & vbCr & "Sales grew." & vbCr
                document.SaveAs2(IO.Path.Combine(folder.FullName, "Report.docx"))
                Dim addIn As New WordAddIn.ThisAddIn(application)
                Dim ribbon = addIn.GetRibbonExtensibility()
                Dim xml = XDocument.Parse(ribbon.GetCustomUI("Microsoft.Word.Document"))
                addIn.OnStartup()
                ribbon.GetType().GetMethod(xml.Root.Attribute("onLoad").Value).Invoke(ribbon, {New LoadedRibbonUI()})

                ' The stored item as StoredDocumentFactory makes it, but for the thumbnail and page count, which need rendering.
                Dim stored As New StoredDocument(Guid.NewGuid().ToString(), "Report", document.Content.Text, "tester", Date.UtcNow, Guid.NewGuid().ToString(), {}, 1, New Tags())
                Dim publisher As New WordPublisher("Report", New FileSystemPath(libraryFolder.FullName))
                publisher.PublishAsync(WordPublisher.GetDocument(document), New List(Of IStoredItem) From {stored}, "Report").Wait()

                Dim root = LibraryRootFactory.Build("Team", libraryFolder.FullName, PathType.UNC)
                Dim localCache As New LocalCache(folder.CreateSubdirectory("cache"))
                Dim synchronizer As New LibrarySynchronizer(localCache, NinjectKernel.Get(Of ILibraryRootsController)())
                synchronizer.TrySynchronize({root})
                Dim cached = localCache.GetElementsById(Of IStoredDocument)()(stored.Id)

                Assert.Equal("Report", cached.StoredItem.Name)
                Assert.Equal(document.Content.Text, application.Documents.Add(cached.CachedStorageUnit.GetContentFile().FullName).Content.Text)
            Finally
                folder.Delete(True)
            End Try
        End Sub
    End Class
End Namespace
