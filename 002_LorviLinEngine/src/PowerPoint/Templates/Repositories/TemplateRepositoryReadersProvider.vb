' Lists the template libraries to read and builds one reader per library. The general library
' always comes first. Further entries come from subfolders of the current templates folder that
' match a configured library root, and each carries that root's friendly name and path. Create
' then picks GeneralTemplatesRepositoryReader for the general name and otherwise a
' LibraryTemplateRepositoryReader over that library's template folder, creating the folder if it
' is missing.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.Templates.Repositories
Public Class TemplateRepositoryReadersProvider
    Implements ITemplateRepositoryReadersProvider

    Private ReadOnly _templateList As ITemplateList
    Private ReadOnly _modifiedTemplateChecker As ModifiedTemplateChecker
    Private ReadOnly _templateBackupInfoService As TemplateBackupInfoService
    Protected ReadOnly LibraryRootsController As ILibraryRootsController
    Private ReadOnly _templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
    Protected ReadOnly MappingHelper As ILibraryRootsToTemplateFolderMappingHelper


    Public Sub New(templateList As ITemplateList, modifiedTemplateChecker As ModifiedTemplateChecker, templateBackupInfoService As TemplateBackupInfoService,
                   libraryRootsController As ILibraryRootsController, templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler,
                   mappingHelper As ILibraryRootsToTemplateFolderMappingHelper)
        _templateList = templateList
        _modifiedTemplateChecker = modifiedTemplateChecker
        _templateBackupInfoService = templateBackupInfoService
        Me.LibraryRootsController = libraryRootsController
        _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
        Me.MappingHelper = mappingHelper
    End Sub


    ''' <summary>
    ''' The metadata list is computed eagerly on each call, but Select is lazy, so readers are built
    ''' only when the result is enumerated and are built again on every enumeration.
    ''' </summary>
    Public Function GetAllReaders() As IEnumerable(Of ITemplateRepositoryReader) Implements ITemplateRepositoryReadersProvider.GetAllReaders
        Dim libraryMetadatas = GetTemplateLibraryMetadataList()
        Return libraryMetadatas.Select(Function(libraryMetadata) Create(libraryMetadata))
    End Function

    Protected Function GetTemplateLibraryMetadataList() As List(Of LibraryMetadata)
        Dim templatesLibraryList = New List(Of LibraryMetadata) From {
            New LibraryMetadata(GeneralTemplatesRepository.RepositoryName)}
        Dim optionsLibraryRoots = LibraryRootsController.GetLibraryRoots()

        ' For each subfolder, the first library root that the mapping helper matches to the folder
        ' name is taken. Folders with no matching root yield Nothing and are dropped by the next
        ' filter, and configured roots without a folder are never listed.
        Dim roots = FileSystem.ExistingCurrentTemplatesFolder _
            .EnumerateDirectories() _
            .Select(Function(directoryInfo) optionsLibraryRoots.FirstOrDefault(Function(root) MappingHelper.RootMatchesRepositoryFolderName(root.Path.PathAsString, directoryInfo.Name)))
        Dim rootsFiltered = roots.Where(Function(libraryRoot) libraryRoot IsNot Nothing)
        ' Only library entries get a Path; the general entry leaves it unset, and Create branches
        ' on the name before Path is ever read.
        templatesLibraryList.AddRange(rootsFiltered.Select(Function(libraryRoot) New LibraryMetadata(libraryRoot.FriendlyName) With {.Path = libraryRoot.Path.PathAsString}))

        Return templatesLibraryList
    End Function

    Private Function Create(libraryMetadata As LibraryMetadata) As ITemplateRepositoryReader
        If IsGeneralTemplatesRepository(libraryMetadata.FriendlyName) Then
            Return New GeneralTemplatesRepositoryReader(_templateList, _modifiedTemplateChecker, _templateBackupInfoService, _templatesAndStylesChangeHandler)
        Else
            Return GetLibraryTemplateRepositoryReader(libraryMetadata)
        End If
    End Function

    ''' <summary>
    ''' Exact comparison against RepositoryName, so a library root whose friendly name equals it
    ''' would also get the general reader.
    ''' </summary>
    Public Shared Function IsGeneralTemplatesRepository(name As String) As Boolean
        Return name = GeneralTemplatesRepository.RepositoryName
    End Function

    Private Function GetLibraryTemplateRepositoryReader(libraryMetadata As LibraryMetadata) As LibraryTemplateRepositoryReader
        ' The folder is the current templates folder combined with the folder name the mapping
        ' helper derives from the root path; it is created if missing so the reader always has a
        ' folder to read.
        Dim templateFolderPath = FileSystem.ExistingCurrentTemplatesFolder.ToStructuredPath().Combine(MappingHelper.GetTemplateFolderNameForRoot(libraryMetadata.Path)).PathAsString
        FileSystem.EnsureFolderIsCreated(templateFolderPath)
        Dim templateFolder = New LocalFolder(templateFolderPath)
        Dim templateDeserializer = New LibraryTemplatesDeserializer(templateFolder)
        ' The reader is named by the library's friendly name and reads templates through a
        ' deserializer over the same local folder.
        Dim libraryTemplateRepositoryReader As LibraryTemplateRepositoryReader = New LibraryTemplateRepositoryReader(libraryMetadata.FriendlyName, templateFolder, templateDeserializer, _modifiedTemplateChecker, _templateBackupInfoService)
        Return libraryTemplateRepositoryReader
    End Function

End Class
End Namespace
