' Mirrors the template folders of every accessible library root into a local cache folder, with
' one subfolder per root. TryDownloadLibraryTemplates lists the roots and updates each one's cache
' subfolder. It then removes cache subfolders for roots that no longer exist, and it logs and
' swallows any exception, so a failure never reaches the caller. For each root,
' LibraryTemplateChangesDetector compares the library's template folder with the cached copy.
' Stale folders are deleted before new ones are copied, and only files that match the potx pattern
' are copied.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.PowerPoint.Customization.TemplateSelection
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem.ConfigurationFromLibraries.Templates
    Public Class LibraryTemplatesDownloader

        Private Const LogLibraryTemplatesDownload = "[Library Templates Download]"

        Private ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper
        Private ReadOnly _mappingHelper As ILibraryRootsToTemplateFolderMappingHelper

        Public Sub New(templateLibraryRootsHelper As TemplateLibraryRootsHelper, mappingHelper As ILibraryRootsToTemplateFolderMappingHelper)
            _templateLibraryRootsHelper = templateLibraryRootsHelper
            _mappingHelper = mappingHelper
        End Sub

        Public Sub TryDownloadLibraryTemplates()
            Try
                Dim cacheFolder = New LocalFolder(LorviLin.Common.Config.FileSystem.ExistingCacheTemplatesFolder.FullName)
                ' The list is materialised so that List.ForEach can process the roots one at a
                ' time; a failure on one root aborts the rest through the outer Catch.
                Dim libraryRoots = _templateLibraryRootsHelper.GetAccessibleLibraryRootsCompatibleWithTemplates().ToList()

                libraryRoots.ForEach(Sub(root) UpdateLibraryRootTemplatesCache(root, cacheFolder))

                ' This runs after every root is processed, so cache subfolders whose root is no
                ' longer listed are pruned.
                _templateLibraryRootsHelper.RemoveDeletedLibraryRootsFromFolder(cacheFolder)

                Log.Info($"{LogLibraryTemplatesDownload} Updated Library Templates Cache")
            Catch ex As Exception
                Log.[Error]($"{LogLibraryTemplatesDownload} Unexpected error while updating library templates cache", ex)
            End Try
        End Sub

        Private Sub UpdateLibraryRootTemplatesCache(libraryRoot As ILibraryRoot, cacheFolder As IFolder)
            Dim libraryTemplateFolder = libraryRoot.GetFolder(libraryRoot.Path.Combine(LorviLin.Common.Config.FileSystem.LibraryTemplatesRelativePath))
            ' The cache subfolder name comes from the mapping helper rather than from the root
            ' path itself, so the same root always maps back to the same subfolder.
            Dim libraryRootFolderPath = Path.Combine(cacheFolder.FullName, _mappingHelper.GetTemplateFolderNameForRoot(libraryRoot.Path.PathAsString))

            ' A root without a templates folder leaves no cache behind, so the updater will later
            ' see nothing to install for it.
            If Not libraryTemplateFolder.Exists Then
                ' If library templates' folder is not found, simply delete the cache folder corresponding to the current library root
                Call New DirectoryInfo(libraryRootFolderPath).SaferDeleteFolderAndContent()
                Return
            End If

            LorviLin.Common.Config.FileSystem.EnsureFolderIsCreated(libraryRootFolderPath)
            Dim libraryRootFolderCache = New LocalFolder(libraryRootFolderPath)

            Dim changesToPropagate = LibraryTemplateChangesDetector.GetChangesInSource(libraryTemplateFolder, libraryRootFolderCache)

            Log.Info($"{LogLibraryTemplatesDownload} Changes to cache of {libraryRoot.FriendlyName}: {changesToPropagate.Item1.Count()} to add; {changesToPropagate.Item2.Count()} to remove")

            ' Item2 holds the folders to remove and Item1 the folders to add; deletions run first
            ' so that copies land in a cleaned cache.
            changesToPropagate.Item2.ForEach(Sub(folder) folder.Delete())

            ' Only potx template files are copied into the cache; other files in the library
            ' folder are ignored.
            changesToPropagate.Item1.ForEach(Sub(folder) folder.CopyToLocalPath(libraryRootFolderCache.FullName, TemplateRepositoryReaderBase.PotxFilesPattern))
        End Sub


    End Class
End Namespace
