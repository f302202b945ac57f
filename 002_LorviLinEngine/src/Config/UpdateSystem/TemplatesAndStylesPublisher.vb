' Publishes edited templates and styles in two stages. First the general templates, Excel themes,
' Word templates and PowerPoint table styles are exported as a .LorviLin customization from the
' config folder. Then each changed library repository is copied into its writable library root,
' online or local, and into the local templates cache. The library stage runs only after the
' general stage succeeds. A failed general export puts back the pending-change flags and the
' deleted backups captured beforehand. State is shared through FileSystem folders and the change
' handler's pending flags.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.UIControllers
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace Config.UpdateSystem
    Public Class TemplatesAndStylesPublisher
        ''' <summary>
        ''' Prefix added to every log line this class writes.
        ''' </summary>
        Private Const TemplatesAndStylePublish = "[Templates and Styles Publish]"

        Private ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper
        Private ReadOnly _description As String
        Private ReadOnly _onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory
        Private ReadOnly _templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
        Private ReadOnly _libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper
        Private ReadOnly _optionSystem As IOptionSystem

        Public Sub New(templateLibraryRootsHelper As TemplateLibraryRootsHelper, description As String, onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory, templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler, libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper, optionSystem As IOptionSystem)
            _templateLibraryRootsHelper = templateLibraryRootsHelper
            _description = description
            _onlineFileStorageWrapperFactory = onlineFileStorageWrapperFactory
            _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
            _libraryRootToTemplatesFolderMappingHelper = libraryRootToTemplatesFolderMappingHelper
            _optionSystem = optionSystem
        End Sub

        Private Sub LogTemplatesAndStylesPublish(text As String)
            Log.Info($"{TemplatesAndStylePublish} {text}")
        End Sub

        ''' <summary>
        ''' AndAlso short-circuits, so library templates are not published when the general stage
        ''' returns False. The "Publish successful" log is written whatever the result is. Any
        ''' exception, including one from a library root lookup, ends in False.
        ''' </summary>
        Public Function TryPublishTemplateChanges(changedRepositories As List(Of ITemplateRepositoryReader), templatesPublishRequirementsSequence As RequirementsSequence) As Boolean
            Try
                Dim result = PublishToGeneralTemplates(changedRepositories, templatesPublishRequirementsSequence) AndAlso PublishToLibraryTemplates(changedRepositories)

                LogTemplatesAndStylesPublish("Publish successful")
                Return result
            Catch ex As Exception
                Log.[Error](TemplatesAndStylePublish & " Unexpected error while publishing templates current folder", ex)
                Return False
            End Try
        End Function

        Private Function PublishToGeneralTemplates(changedRepositories As List(Of ITemplateRepositoryReader), templatesPublishRequirementsSequence As RequirementsSequence) As Boolean
            ' General export runs when Excel, Word or table-style changes are pending, or when a
            ' general repository changed. An integrator also exports when every change is general
            ' or the list is empty. A non-integrator with only library changes skips the export,
            ' and this method still returns True.
            If HasOtherChangesThanLibraryTemplates(changedRepositories) OrElse (_optionSystem.IsIntegrator AndAlso AreNoChangesInLibraryTemplates(changedRepositories)) Then
                ' The state is captured before exporting so that it can be put back if the export
                ' is refused or fails.
                Dim generalTemplatesAndStylesState = BackupGeneralTemplatesAndStylesState()

                If Not PublishGeneralTemplatesAndStyles(templatesPublishRequirementsSequence) Then
                    RestoreGeneralTemplatesAndStylesState(generalTemplatesAndStylesState)
                    Return False
                End If
            End If

            LogTemplatesAndStylesPublish("Published General Templates")
            Return True
        End Function

        Private Function HasOtherChangesThanLibraryTemplates(changedRepositories As List(Of ITemplateRepositoryReader)) As Boolean
            Return _templatesAndStylesChangeHandler.HasPendingExcelThemesChanges OrElse
                _templatesAndStylesChangeHandler.HasPendingWordTemplatesChanges OrElse
                _templatesAndStylesChangeHandler.HasPendingPowerPointTableStylesChanges OrElse
                changedRepositories.Any(Function(l) TemplateRepositoryReadersProvider.IsGeneralTemplatesRepository(l.Name))
        End Function

        Private Function BackupGeneralTemplatesAndStylesState() As GeneralTemplatesAndStylesState
            ' The returned list records what was deleted. The restore step passes it back to the
            ' recycle bin recovery.
            Dim removedDeletedBackups = TemplateBackup.RemoveGeneralBackupsAndDeletedTemplateFolders()

            ' The pending flags are read after the backups are removed and before the export,
            ' which is the moment the restore step needs to reproduce.
            Return New GeneralTemplatesAndStylesState(_templatesAndStylesChangeHandler.HasPendingExcelThemesChanges,
                                                       _templatesAndStylesChangeHandler.HasPendingWordTemplatesChanges,
                                                       _templatesAndStylesChangeHandler.HasPendingPowerPointTableStylesChanges,
                                                       removedDeletedBackups)
        End Function

        Private Sub RestoreGeneralTemplatesAndStylesState(generalTemplatesAndStylesState As GeneralTemplatesAndStylesState)
            ' A flag is signalled again only if it was pending before the attempt, so a failed
            ' publish does not raise flags for types that had no changes.
            If generalTemplatesAndStylesState.HasPendingExcelThemesChanges Then
                _templatesAndStylesChangeHandler.SignalExcelStylesOutOfDate()
            End If

            If generalTemplatesAndStylesState.HasPendingWordTemplatesChanges Then
                _templatesAndStylesChangeHandler.SignalWordTemplatesOutOfDate()
            End If

            If generalTemplatesAndStylesState.HasPendingPowerPointTableStylesChanges Then
                _templatesAndStylesChangeHandler.SignalPowerPointTableStylesOutOfDate()
            End If

            TemplateBackup.RestoreDeletedBackupsFromRecycleBin(generalTemplatesAndStylesState.DeletedBackups)
        End Sub

        Private Function PublishGeneralTemplatesAndStyles(requirementsSequence As RequirementsSequence) As Boolean
            LogTemplatesAndStylesPublish($"Generating the .LorviLin from {FileSystem.ConfigFolder}...")
            ' The requirements sequence is checked first. If it fails, nothing is exported and the
            ' general stage reports failure.
            Dim canExportConfiguration = UICustomizationExporter.CheckExportPossible(requirementsSequence)

            If Not canExportConfiguration Then
                LogTemplatesAndStylesPublish($"Publish not possible")
                Return False
            End If

            ' The export reads the whole config folder. The description given to the constructor
            ' is what the name service works with.
            Dim success = UICustomizationExporter.UIExport(Nothing, FileSystem.ConfigFolder, New SimpleTemplatesAndStylesNameService(_description))

            If success Then
                ' The logged path is the repository path from the effective settings, not the
                ' config folder that was exported.
                LogTemplatesAndStylesPublish($"Published the .LorviLin on path {EffectiveSettings.Instance.RepositoryPath}")
            Else
                LogTemplatesAndStylesPublish($"Publish failed")
            End If

            Return success
        End Function

        Private Function PublishToLibraryTemplates(changedRepositories As List(Of ITemplateRepositoryReader)) As Boolean
            ' When only general repositories changed, there is nothing to copy, and the stage
            ' counts as successful.
            If AreNoChangesInLibraryTemplates(changedRepositories) Then
                Return True
            End If

            ' Library backups are removed before overwriting. Unlike the general stage, this stage
            ' has no restore path if a later step throws.
            TemplateBackup.RemoveLibraryBackupsAndDeletedTemplateFolders()
            Dim libraryRootFolders = GetLibraryRootFolders()
            Dim libraryRoots = _templateLibraryRootsHelper.GetWriteableLibraryRootsCompatibleWithTemplates().ToList()

            ' Each changed non-general repository is matched to the writable root whose
            ' FriendlyName equals the repository name. First throws when no root matches, and that
            ' exception surfaces as False from TryPublishTemplateChanges. The query is lazy, so it
            ' is evaluated again inside each Any call below.
            Dim libraryRootsWithTemplatesChanged = From repo In changedRepositories
                    Where Not TemplateRepositoryReadersProvider.IsGeneralTemplatesRepository(repo.Name)
                    Select libraryRoots.First(Function(root) repo.Name = root.FriendlyName)

            ' Keeps only the subfolders of the current templates folder whose names the mapping
            ' helper ties to the path of a changed root. Folders of unchanged libraries are left
            ' alone.
            Dim libraryRootFoldersChanged = libraryRootFolders.Where(
                Function(d) libraryRootsWithTemplatesChanged.Any(
                    Function(root) _libraryRootToTemplatesFolderMappingHelper.RootMatchesRepositoryFolderName(root.Path.PathAsString, d.Name)))

            libraryRootFoldersChanged.ForEach(
                Sub(localRootFolderInCurrent) OverrideLibraryAndCacheWithCurrentContent(libraryRoots, localRootFolderInCurrent))

            LogTemplatesAndStylesPublish("Published Library Templates")

            Return True
        End Function

        Private Function AreNoChangesInLibraryTemplates(changedRepositories As List(Of ITemplateRepositoryReader)) As Boolean
            Return Not changedRepositories.Any(Function(repo) Not TemplateRepositoryReadersProvider.IsGeneralTemplatesRepository(repo.Name))
        End Function

        ''' <summary>
        ''' The library from the list of library roots corresponding to the local folder will have it's content replaced.
        ''' If a library root is online, the method adds the local folder data to the online repository.
        ''' The library content of the cache folder and of each offline library will be replaced with the local folder's content.
        ''' </summary>
        Private Sub OverrideLibraryAndCacheWithCurrentContent(libraryRoots As List(Of ILibraryRoot), localRootFolderInCurrent As IFolder)
            ' No matching root means the folder is skipped. SingleOrDefault throws if two roots
            ' match the same folder name.
            Dim associatedLibraryRoot = libraryRoots.SingleOrDefault(Function(l) _libraryRootToTemplatesFolderMappingHelper.RootMatchesRepositoryFolderName(l.Path.PathAsString, localRootFolderInCurrent.Name))

            If associatedLibraryRoot Is Nothing Then
                Return
            End If

            LogTemplatesAndStylesPublish($"Publishing library {associatedLibraryRoot.FriendlyName} ({associatedLibraryRoot.Path})")

            ' The online check uses the unexpanded path, while the log line and the local copy use
            ' the expanded Path.
            If PathHelper.IsOnlinePath(associatedLibraryRoot.UnexpandedPath) Then
                ' Online roots get the folder's content through the online publisher. The local
                ' delete and copy steps below are not used for them.
                Dim online = New OnlineLibraryRootTemplatesPublisher(associatedLibraryRoot, _onlineFileStorageWrapperFactory)
                online.OverrideOnlineLibraryRootContent(localRootFolderInCurrent)
            Else
                OverrideLocalLibraryRootContent(localRootFolderInCurrent, associatedLibraryRoot)
            End If

            ' The cache is replaced for online and local roots alike, after the root itself has
            ' been updated.
            OverrideCacheFolderContent(localRootFolderInCurrent)
        End Sub

        Private Shared Function GetLibraryRootFolders() As IEnumerable(Of IFolder)
            Dim localCurrentLibraryFolder As New LocalFolder(FileSystem.ExistingCurrentTemplatesFolder.FullName)
            Return localCurrentLibraryFolder.EnumerateFolders("*")
        End Function

        Private Shared Sub OverrideLocalLibraryRootContent(localRootFolderInCurrent As IFolder, associatedLibraryRoot As ILibraryRoot)
            ' The target is the root path combined with the library templates relative path. That
            ' whole folder is deleted and then rebuilt, so any template not present locally is
            ' removed from the library.
            Dim currentTemplatesFolderPath = Path.Combine(associatedLibraryRoot.Path.PathAsString, FileSystem.LibraryTemplatesRelativePath)

            DeleteLocalLibraryRootTemplatesFolder(currentTemplatesFolderPath)
            PublishAllFilesToLocalLibraryRoot(currentTemplatesFolderPath, localRootFolderInCurrent)
        End Sub

        Private Shared Sub DeleteLocalLibraryRootTemplatesFolder(libraryRootTemplatesFolderPath As String)
            Dim localLibraryRootTemplatesFolder = New LocalFolder(libraryRootTemplatesFolderPath)
            localLibraryRootTemplatesFolder.Delete()
        End Sub

        Private Shared Sub PublishAllFilesToLocalLibraryRoot(libraryRootTemplatesFolderPath As String, localRootFolderInCurrent As IFolder)
            ' The wildcard takes only subfolders named in the 8-4-4-4-12 character layout of a
            ' GUID. Other subfolders are not published.
            Dim repositoryTemplateFolders = localRootFolderInCurrent.EnumerateFolders("????????-????-????-????-????????????")

            repositoryTemplateFolders.ForEach(
                Sub(templateFolder) templateFolder.CopyToLocalPath(libraryRootTemplatesFolderPath, TemplateRepositoryReaderBase.PotxFilesPattern)
            )
        End Sub

        ''' <summary>
        ''' Any cache folder that matches the folder name gets it's content replaced by the updated local folder content.
        ''' </summary>
        Private Shared Sub OverrideCacheFolderContent(localRootFolderInCurrent As IFolder)
            ' The same-named cache subfolder is emptied first, so files removed locally do not
            ' linger in the cache after the copy.
            EmptyLibraryCacheFolder(localRootFolderInCurrent.Name)
            PublishAllFilesToCacheFolder(localRootFolderInCurrent)
        End Sub

        Private Shared Sub EmptyLibraryCacheFolder(libraryCacheFolderName As String)
            ' The cache folder path is the cache templates folder combined with the name of the
            ' local library folder.
            Dim libraryCacheFolder As String = FileSystem.ExistingCacheTemplatesFolder.ToStructuredPath().Combine(libraryCacheFolderName).PathAsString

            Dim cacheFolder As New LocalFolder(libraryCacheFolder)
            ' Only the contents are deleted, so the cache folder itself stays in place.
            cacheFolder.DeleteContent()
        End Sub

        Private Shared Sub PublishAllFilesToCacheFolder(localRootFolderInCurrent As IFolder)
            Dim localCurrentCacheFolder As New LocalFolder(FileSystem.ExistingCacheTemplatesFolder.FullName)
            ' Unlike the library root copy, the "*" pattern copies every file, not only .potx
            ' templates.
            localRootFolderInCurrent.CopyToLocalPath(localCurrentCacheFolder.FullName, "*")
        End Sub
    End Class
End Namespace
