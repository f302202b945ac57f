' Installs templates from the local cache, which LibraryTemplatesDownloader fills, into the
' current templates folder that is actually used. Each cache subfolder is matched by name to a
' subfolder of the current folder and synchronised with the same change detector. After that,
' current subfolders whose library root has gone are removed. A subfolder with no changes is left
' alone. Otherwise stale folders are deleted, everything is copied, and the templates JSON is
' regenerated through PowerPoint. Errors are logged and swallowed.
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Customization.TemplateSelection
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools.Powerpoint

Namespace Config.UpdateSystem.ConfigurationFromLibraries.Templates
    Public Class LibraryTemplatesUpdater

        Private Const LogLibraryTemplatesUpdate = "[Library Templates Update]"

        ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper

        Public Sub New(templateLibraryRootsHelper As TemplateLibraryRootsHelper)
            _templateLibraryRootsHelper = templateLibraryRootsHelper
        End Sub

        Public Sub TryInstallPendingLibraryTemplates()
            Try

                Dim cacheTemplatesFolder = LorviLin.Common.Config.FileSystem.ExistingCacheTemplatesFolder
                Dim currentTemplatesFolder = LorviLin.Common.Config.FileSystem.ExistingCurrentTemplatesFolder

                Dim cacheLibraryFolder = cacheTemplatesFolder.EnumerateDirectories().Select(Function(folder) New LocalFolder(folder.FullName))
                ' The current subfolder takes the cache subfolder's name, so both sides keep the
                ' same per-root naming.
                cacheLibraryFolder.ForEach(Sub(libraryCacheFolder) UpdateContentIfOutdated(libraryCacheFolder, Path.Combine(currentTemplatesFolder.FullName, libraryCacheFolder.Name)))

                _templateLibraryRootsHelper.RemoveDeletedLibraryRootsFromFolder(New LocalFolder(currentTemplatesFolder.FullName))

                Log.Info($"{LogLibraryTemplatesUpdate} Updated Library Templates Current folder content")
            Catch ex As Exception
                Log.[Error]($"{LogLibraryTemplatesUpdate} Unexpected error while updating library templates current folder", ex)
            End Try
        End Sub

        Private Shared Sub UpdateContentIfOutdated(libraryCacheFolder As IFolder, libraryCurrentFolderPath As String)

            LorviLin.Common.Config.FileSystem.EnsureFolderIsCreated(libraryCurrentFolderPath)
            Dim libraryCurrentFolder = New LocalFolder(libraryCurrentFolderPath)

            Dim changesToPropagate = LibraryTemplateChangesDetector.GetChangesInSource(libraryCacheFolder, libraryCurrentFolder)
            Log.Info($"{LogLibraryTemplatesUpdate} Changes to work folder {libraryCurrentFolderPath.ToStructuredPath().FileOrFolderName}: {changesToPropagate.Item1.Count()} to add; {changesToPropagate.Item2.Count()} to remove")
            ' Returning here also skips the JSON regeneration, which needs PowerPoint, when
            ' nothing changed.
            If Not HasChanges(changesToPropagate) Then Return
            changesToPropagate.Item2.ForEach(Sub(folder) folder.Delete())

            ' Unlike the download step, which filters on potx, this copies every file because the
            ' cache already holds only what should be installed.
            changesToPropagate.Item1.ForEach(Sub(folder) folder.CopyToLocalPath(libraryCurrentFolderPath,
                                                                                "*"))
            GenerateJsonFileForCacheLibrary(libraryCurrentFolder)
        End Sub

        ''' <summary>
        ''' The tuple is (folders to add, folders to remove); either list being non-empty counts as
        ''' a change.
        ''' </summary>
        Private Shared Function HasChanges(changesToPropagate As (IEnumerable(Of IFolder), IEnumerable(Of IFolder))) As Boolean
            Return changesToPropagate.Item2.Any() OrElse changesToPropagate.Item1.Any()
        End Function


        Private Shared Sub GenerateJsonFileForCacheLibrary(libraryDirectory As IFolder)
            ' The JSON is built from the installed template files using the running PowerPoint
            ' application.
            Dim presentationHelper As New PresentationHelper(Engine.PowerPoint.Application)
            Dim templatesPersistence = New LibraryTemplatesPersistence(libraryDirectory, presentationHelper)
            templatesPersistence.SaveFromTemplateFiles()
        End Sub
    End Class

End Namespace
