' Publishes local template version folders to the library root's online storage in two passes. The
' first empties the online "LorviLin Configuration/Templates" version folders and removes those
' with no local counterpart. The second creates any missing folder levels and uploads each local
' version folder's .potx files. The wrapper is built once in the constructor from the same root,
' so both passes hit one backend, and deletion must come first or it would wipe the new uploads.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Common.Extensions

Namespace Config.UpdateSystem

    ''' <summary>
    ''' Replaces the template version folders under "LorviLin Configuration/Templates" in the online
    ''' library with the local ones.
    ''' </summary>
    Friend Class OnlineLibraryRootTemplatesPublisher

        Private ReadOnly _libraryRoot As ILibraryRoot
        Private ReadOnly _wrapper As IOnlineFileStorageWrapper

        Public Sub New(libraryRoot As ILibraryRoot, onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory)
            Me._libraryRoot = libraryRoot
            Me._wrapper = onlineFileStorageWrapperFactory.Create(Me._libraryRoot)
        End Sub

        Public Sub OverrideOnlineLibraryRootContent(localRootFolder As IFolder)

            ' The wildcard matches GUID-shaped names (8-4-4-4-12 characters); only names are kept,
            ' to compare with online folder names.
            Dim localTemplates As IEnumerable(Of String) = localRootFolder.EnumerateFolders("????????-????-????-????-????????????").Select(Function(f) f.Name)

            DeleteTemplatesInOnlineLibraryRoot(localTemplates)

            'Then publish all local files to backend
            PublishAllFilesToOnlineLibraryRoot(localRootFolder)

        End Sub

        Private Sub DeleteTemplatesInOnlineLibraryRoot(localTemplates As IEnumerable(Of String))

            ' delete online folders that do not exist locally
            Dim templatePath As StructuredPath = Me._libraryRoot.Path.Combine("LorviLin Configuration").Combine("Templates")
            Dim templateFolder = New FileOrFolder.OnlineFolder(Me._wrapper, New UrlLikePath(templatePath.PathAsString))
            If Not templateFolder.Exists Then
                Return
            End If

            Dim versionFoldersToDelete = templateFolder.EnumerateFolders("????????-????-????-????-????????????").ToList()
            ' Every matching online folder is emptied, even ones that also exist locally, so stale
            ' files in kept folders do not survive.
            versionFoldersToDelete _
            .ForEach(Sub(sf)
                         sf.DeleteContent()
                     End Sub)

            ' Only folders whose name is missing locally are removed outright; online A and B with
            ' local A leaves A empty and deletes B.
            versionFoldersToDelete _
                .Where(Function(sf) Not localTemplates.Contains(sf.Name)) _
                .ForEach(Sub(sf)
                             sf.Delete()
                         End Sub)

        End Sub

        Private Sub PublishAllFilesToOnlineLibraryRoot(localRootFolder As IFolder)

            Dim templateFolderUrl As UrlLikePath = New UrlLikePath("LorviLin Configuration").Combine("Templates").AsUrlLikePath()

            ' Folders are created top-down because Templates is added inside "LorviLin
            ' Configuration".
            Dim library = Me._wrapper.GetFolderOrNothing(New UrlLikePath("LorviLin Configuration"))
            ' A missing parent is added with an empty parent path, that is, at the storage root.
            If library Is Nothing Then Me._wrapper.AddFolder("LorviLin Configuration", New UrlLikePath(""))

            Dim folderWrapper = Me._wrapper.GetFolderOrNothing(templateFolderUrl)
            If folderWrapper Is Nothing Then Me._wrapper.AddFolder("Templates", New UrlLikePath("LorviLin Configuration"))

            ' Unlike the deletion pass, this takes every local subfolder, not only GUID-named
            ' ones.
            localRootFolder.EnumerateFolders("*").ForEach(
                Sub(folder)
                    Dim versionFolderUrl As UrlLikePath = templateFolderUrl.Combine(folder.Name).AsUrlLikePath()
                    Dim versionFolderWrapper = Me._wrapper.GetFolderOrNothing(versionFolderUrl)
                    If versionFolderWrapper Is Nothing Then
                        Me._wrapper.AddFolder(folder.Name, templateFolderUrl)
                    End If

                    'publish template files
                    folder.EnumerateFiles(String.Format("*{0}", ".potx")).ForEach(
                        Sub([file])
                            Dim fs As FileStream = New System.IO.FileInfo([file].FullName).OpenRead()
                            Me._wrapper.UploadFile(versionFolderUrl.Combine([file].Name).AsUrlLikePath(), fs)
                        End Sub)
                End Sub)
        End Sub

    End Class
End Namespace
