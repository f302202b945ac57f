' Reads a template library stored in one folder. The template list is loaded once from the
' library's JSON through LibraryTemplatesDeserializer. Deleted templates are found by scanning
' that folder for subfolders that have a backup record but no .potx file left. The library
' metadata string is passed to the base as the repository name.
Imports LorviLin.Common
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Repositories

    Public Class LibraryTemplateRepositoryReader
        Inherits TemplateRepositoryReaderBase

        Private ReadOnly _libraryTemplatesDeserializer As LibraryTemplatesDeserializer
        ''' <summary>
        ''' Loaded on first access and then cached for the reader's lifetime, so later edits to the
        ''' JSON file are not seen by this instance.
        ''' </summary>
        Private ReadOnly _templates As Lazy(Of List(Of LorviLin.Engine.PowerpointToolbox.Templates.Template))
        Private ReadOnly _templateBackupInfoService As TemplateBackupInfoService

        Protected ReadOnly Property TemplatesDirectory As IFolder
        Protected ReadOnly Property Templates As List(Of Template)
            Get
                Return _templates.Value
            End Get
        End Property

        Public Sub New(ByVal libraryMetadata As String,
                       ByVal repositoryFolder As IFolder,
                       ByVal libraryTemplatesDeserializer As LibraryTemplatesDeserializer,
                       modifiedTemplateChecker As ModifiedTemplateChecker,
                       templateBackupInfoService As TemplateBackupInfoService)
            MyBase.New(libraryMetadata, modifiedTemplateChecker)
            TemplatesDirectory = repositoryFolder
            _libraryTemplatesDeserializer = libraryTemplatesDeserializer
            _templateBackupInfoService = templateBackupInfoService
            _templates = New Lazy(Of List(Of Template))(AddressOf DeserializeTemplates)
        End Sub

        Private Function DeserializeTemplates() As List(Of Template)
            Return _libraryTemplatesDeserializer.DeserializeTemplates()
        End Function

        ''' <summary>
        ''' Returns the cached list itself, so changes a caller makes to it affect later calls.
        ''' </summary>
        Public Overrides Function GetAllTemplates() As IEnumerable(Of Template)
            Return Templates
        End Function

        ''' <summary>
        ''' Only .potx files are checked, so a folder holding just .pptx files still counts as
        ''' deleted if it has a backup record.
        ''' </summary>
        Public Overrides Function GetDeletedTemplates() As IEnumerable(Of LorviLin.Engine.PowerpointToolbox.Templates.TemplateDTO)
            Return (TemplatesDirectory.EnumerateFolders("*").
                      Where(Function(f) f.EnumerateFiles(PotxFilesPattern).Count() = 0).
                      Select(Function(templateFolder) _templateBackupInfoService.GetTemplateInfoBackup(templateFolder.FullName)).
                      Where(Function(templateDTO) templateDTO IsNot Nothing))
        End Function
    End Class

End Namespace
