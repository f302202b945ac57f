' Writes a library's TemplatesList.json, the same file LibraryTemplatesDeserializer reads. It
' builds that file either from Template objects already in memory or by rebuilding the list from
' the .potx files on disk. Rebuilding opens each template read-only through IPresentationHelper to
' build its Template before converting it to a DTO.
Imports LorviLin.Common
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Powerpoint

Namespace PowerPoint.Templates.Repositories

    Public Class LibraryTemplatesPersistence
        Inherits LibraryTemplatesDeserializer

        Private ReadOnly _presentationHelper As IPresentationHelper
        Private ReadOnly _templateListJsonPath As String

        Public Sub New(libraryDirectory As IFolder, presentationHelper As IPresentationHelper)
            MyBase.New(libraryDirectory)
            _presentationHelper = presentationHelper
            ' Same path the base class computes; the base copy is private, so it is rebuilt here.
            _templateListJsonPath = IO.Path.Combine(Me.LibraryDirectory.FullName, TemplateslistJson)
        End Sub

        Public Sub Save(templates As List(Of Template))
            Dim templatesDTO = templates _
                            .Select(AddressOf PowerpointToolbox.Templates.TemplateDTO.FromTemplate) _
                            .ToList()
            SaveSerializedTemplates(templatesDTO)
        End Sub

        ''' <summary>
        ''' Looks one level down: each direct subfolder of the library is searched for .potx files,
        ''' and every match becomes one DTO, so a folder with two .potx files gives two entries.
        ''' Names containing ~$ are skipped, since Office uses that prefix for temporary owner
        ''' files.
        ''' </summary>
        Public Sub SaveFromTemplateFiles()
            Dim templatesDTO = LibraryDirectory _
                    .EnumerateFolders("*") _
                    .SelectMany(Function(templateDirectory) _
                                    templateDirectory.EnumerateFiles(TemplateRepositoryReaderBase.PotxFilesPattern) _
                               ) _
                    .Where(Function(file) Not file.Name.Contains("~$")) _
                    .Select(AddressOf CreateTemplateDtoFromPotx) _
                    .ToList()
            SaveSerializedTemplates(templatesDTO)
        End Sub

        Private Function CreateTemplateDtoFromPotx(potx As IFile) As PowerpointToolbox.Templates.TemplateDTO
            Dim builtTemplate As Template = Nothing
            _presentationHelper.WithOpenedReadOnlyPresentation(potx.FullName,
                                                                Sub(presentation) builtTemplate = Template.BuildFromPres(presentation, potx.Parent.Parent.FullName))
            Return PowerpointToolbox.Templates.TemplateDTO.FromTemplate(builtTemplate)
        End Function

        Private Sub SaveSerializedTemplates(templatesDto As List(Of PowerpointToolbox.Templates.TemplateDTO))
            Dim templatesSerializationService = New Serialization.JsonFileSerializationService()

            templatesSerializationService.SaveTo(templatesDto, _templateListJsonPath)
        End Sub

    End Class
End Namespace
