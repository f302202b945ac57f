' Builds and caches one template repository per template library and keeps that cache in step with
' the current library metadata. Each call to GetAllRepositories, and therefore to GetAllTemplates
' and GetOrCreate, reconciles the cache: libraries that are new get a repository, and libraries
' that are gone lose theirs. The general templates library maps to a GeneralTemplatesRepository,
' and every other library gets a LibraryTemplateRepository with its own local folder and
' persistence. All repositories share the presentation helper, rename service, change handler and
' the single TemplateRepositoryHelper built here with this provider as its argument.
Imports System.IO
Imports LorviLin.Common.Collections
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Services
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.Powerpoint


Namespace PowerPoint.Templates.Repositories

    Public Class TemplateRepositoriesProvider
        Inherits TemplateRepositoryReadersProvider
        Implements ITemplateRepositoriesProvider

        Private ReadOnly _templateList As ITemplateList
        Private ReadOnly _templateRenameService As PowerPoint.Templates.Services.TemplateRenameService

        Private ReadOnly _presentationHelper As IPresentationHelper
        Private ReadOnly _templateRepositoryHelper As TemplateRepositoryHelper
        Private ReadOnly _templateRepositories As GenericKeyedCollection(Of String, ITemplateRepository)
        Private ReadOnly _templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
        Private ReadOnly _optionSystem As IOptionSystem
        Private ReadOnly _modifiedTemplateChecker As ModifiedTemplateChecker
        Private ReadOnly _templateBackupInfoService As TemplateBackupInfoService

        ''' <summary>
        ''' A process-wide slot for a provider; this class never assigns it.
        ''' </summary>
        Public Shared Property Instance As ITemplateRepositoriesProvider

        Public Sub New(templateList As ITemplateList,
                       templateRenameService As PowerPoint.Templates.Services.TemplateRenameService,
                       presentationHelper As IPresentationHelper,
                       templateRepositoryHelperFactory As TemplateRepositoryHelperFactory,
                       templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler,
                       optionSystem As IOptionSystem,
                       modifiedTemplateChecker As ModifiedTemplateChecker,
                       templateBackupInfoService As TemplateBackupInfoService,
                       libraryRootsController As ILibraryRootsController,
                       mappingHelper As ILibraryRootsToTemplateFolderMappingHelper)

            MyBase.New(templateList,
                       modifiedTemplateChecker,
                       templateBackupInfoService,
                       libraryRootsController,
                       templatesAndStylesChangeHandler,
                       mappingHelper)

            _templateList = templateList
            _templateRenameService = templateRenameService
            _presentationHelper = presentationHelper
            ' The factory receives this provider itself, and the resulting single helper is passed
            ' to every repository created below.
            _templateRepositoryHelper = templateRepositoryHelperFactory.Create(Me)
            _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
            _optionSystem = optionSystem
            ' Starts empty and is keyed by each repository's Name. It is filled only when
            ' GetAllRepositories first runs.
            _templateRepositories = GenericKeyedCollection(Of String, ITemplateRepository).FromEnumerable(Function(repo) repo.Name, Enumerable.Empty(Of ITemplateRepository))
            _modifiedTemplateChecker = modifiedTemplateChecker
            _templateBackupInfoService = templateBackupInfoService

        End Sub

        ''' <summary>
        ''' Reconciles the repository cache first, through GetAllRepositories. Because SelectMany is
        ''' deferred, each repository's templates are read only when the result is enumerated.
        ''' </summary>
        Public Function GetAllTemplates() As IEnumerable(Of Template) Implements ITemplateRepositoriesProvider.GetAllTemplates
            Return GetAllRepositories().SelectMany(Function(repository) repository.GetAllTemplates())
        End Function

        ''' <summary>
        ''' Brings the cached repositories in line with the current library metadata and returns the
        ''' cache itself, not a copy. Metadata whose FriendlyName is not yet a key gets a
        ''' repository, and cached repositories whose Name matches no metadata are removed. Example:
        ''' with a cache of {A, B} and metadata of {B, C}, C is added, A is removed, B is reused,
        ''' and the result is {B, C}.
        ''' </summary>
        Public Function GetAllRepositories() As IEnumerable(Of ITemplateRepository) Implements ITemplateRepositoriesProvider.GetAllRepositories
            Dim libraryMetadataList = GetTemplateLibraryMetadataList()

            Dim filteredLibraryMetadataList = libraryMetadataList.Where(Function(libraryMetadata)
                                                                            Return Not _templateRepositories.Contains(libraryMetadata.FriendlyName)
                                                                        End Function)

            filteredLibraryMetadataList.ForEach(Sub(libraryMetadata) _templateRepositories.Add(GetExisting(libraryMetadata)))

            ' ToList takes a snapshot of the stale repositories before removing them, so the keyed
            ' collection is not changed while it is being enumerated.
            _templateRepositories.Where(Function(repo)
                                            Return Not libraryMetadataList.Any(Function(libraryMetadata) libraryMetadata.FriendlyName = repo.Name)
                                        End Function).ToList().ForEach(Sub(repo) _templateRepositories.Remove(repo))

            Return _templateRepositories
        End Function


        ''' <summary>
        ''' Shadows the base GetOrCreate, so callers holding a base-typed reference run the base
        ''' version instead. After a reconcile, an existing repository with this name is returned.
        ''' Otherwise a new one is built, added to the cache and announced through
        ''' RepositoryCreated.
        ''' </summary>
        Public Shadows Function GetOrCreate(name As String) As ITemplateRepository Implements ITemplateRepositoriesProvider.GetOrCreate
            Dim existingRepository As ITemplateRepository = GetAllRepositories().FirstOrDefault(Function(repository) repository.Name = name)

            If existingRepository IsNot Nothing Then
                Return existingRepository
            End If

            ' The metadata is looked up again to find the path. When nothing matches, the path
            ' comes from the library root with the same friendly name, so that branch needs such a
            ' root to exist. Without one, FirstOrDefault yields Nothing and reading .Path throws
            ' NullReferenceException.
            Dim libraryMetadata = GetTemplateLibraryMetadataList.FirstOrDefault(Function(m) m.FriendlyName = name)

            If libraryMetadata Is Nothing Then
                libraryMetadata = New LibraryMetadata(name) With {
                    .Path = LibraryRootsController.GetLibraryRoots().FirstOrDefault(Function(root) root.FriendlyName = name).Path.PathAsString
                }
            End If


            ' This path never goes through the general-templates check in GetExisting; it always
            ' builds a LibraryTemplateRepository.
            Dim createdTemplateRepository As ITemplateRepository = CreateLibraryTemplateRepository(libraryMetadata)
            _templateRepositories.Add(createdTemplateRepository)

            RaiseEvent RepositoryCreated()

            Return createdTemplateRepository
        End Function

        Private Function CreateLibraryTemplateRepository(libraryMetadata As LibraryMetadata) As ITemplateRepository

            Dim templateRepository = GetLibraryTemplateRepository(libraryMetadata)
            Return templateRepository
        End Function

        ''' <summary>
        ''' Chooses the repository type for a library found during reconcile. A library recognised
        ''' as the general templates library by its friendly name gets a GeneralTemplatesRepository
        ''' built on the shared template list, and any other library gets a
        ''' LibraryTemplateRepository.
        ''' </summary>
        Private Function GetExisting(libraryMetadata As LibraryMetadata) As ITemplateRepository

            If TemplateRepositoryReadersProvider.IsGeneralTemplatesRepository(libraryMetadata.FriendlyName) Then
                Return GetGeneralTemplatesRepository()
            End If

            Return GetLibraryTemplateRepository(libraryMetadata)
        End Function

        ''' <summary>
        ''' Builds a new instance on every call; reuse comes only from the cache kept by
        ''' GetAllRepositories.
        ''' </summary>
        Private Function GetGeneralTemplatesRepository() As GeneralTemplatesRepository
            Return New GeneralTemplatesRepository(_templateList, _templateRenameService, _templateRepositoryHelper, _modifiedTemplateChecker, _templatesAndStylesChangeHandler, _templateBackupInfoService)
        End Function

        ''' <summary>
        ''' Each library gets its own subfolder of the current templates folder, named by the
        ''' mapping helper from the library's root path. The folder is created if it is missing
        ''' before LocalFolder and LibraryTemplatesPersistence are built on it. That same
        ''' persistence instance goes to the repository for both reading and saving.
        ''' </summary>
        Private Function GetLibraryTemplateRepository(libraryMetadata As LibraryMetadata) As LibraryTemplateRepository
            Dim currentLibraryTemplateFolder = FileSystem.ExistingCurrentTemplatesFolder.FullName.ToStructuredPath.Combine(MappingHelper.GetTemplateFolderNameForRoot(libraryMetadata.Path)).PathAsString
            FileSystem.EnsureFolderIsCreated(currentLibraryTemplateFolder)
            Dim repositoryFolder = New LocalFolder(currentLibraryTemplateFolder)
            Dim libraryTemplatesPersistence = New LibraryTemplatesPersistence(repositoryFolder, _presentationHelper)

            Dim libraryTemplateRepository = New LibraryTemplateRepository(libraryMetadata,
                                                                          _optionSystem,
                                                                          _presentationHelper, _templateRepositoryHelper, _templateRenameService,
                                                                          _templatesAndStylesChangeHandler,
                                                                          repositoryFolder, libraryTemplatesPersistence,
                                                                          _modifiedTemplateChecker,
                                                                          _templateBackupInfoService)

            Return libraryTemplateRepository
        End Function

        ''' <summary>
        ''' Raised only by GetOrCreate when it builds a repository, not when GetAllRepositories adds
        ''' repositories during a reconcile.
        ''' </summary>
        Public Event RepositoryCreated() Implements ITemplateRepositoriesProvider.RepositoryCreated
    End Class

End Namespace
