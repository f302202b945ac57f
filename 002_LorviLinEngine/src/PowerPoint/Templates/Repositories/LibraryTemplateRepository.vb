' Manages the templates of one library folder: it creates static templates, renames, replaces,
' deletes, moves and restores them, and saves the template list after changes. Lookup and reading
' come from the base reader, which gets the library's friendly name, the repository folder and the
' same persistence object this class saves through. Most changes follow one order. First the
' shared TemplateRepositoryHelper makes a backup or does the work, then the in-memory Templates
' list or the template's file is updated, then the list is saved and the change handler is told
' that PowerPoint templates are out of date. Dynamic templates are not handled here: their
' operations throw NotSupportedException.
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.Powerpoint

Namespace PowerPoint.Templates.Repositories

    Public Class LibraryTemplateRepository
        Inherits LibraryTemplateRepositoryReader
        Implements ITemplateRepository

        ''' <summary>
        ''' Kept here so SaveTemplateList can write the Templates list through the same persistence
        ''' object that the constructor also hands to the base reader.
        ''' </summary>
        Private ReadOnly _libraryTemplatesPersistence As LibraryTemplatesPersistence
        Private ReadOnly _optionSystem As IOptionSystem
        Private ReadOnly _presentationHelper As IPresentationHelper
        Private ReadOnly _templateRepositoryHelper As TemplateRepositoryHelper
        Private ReadOnly _templateRenameService As PowerPoint.Templates.Services.ITemplateRenameService
        Private ReadOnly _templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler

        ''' <summary>
        ''' Taken from libraryMetadata.Path. The templates themselves live under the
        ''' repositoryFolder given to the base, not under this path.
        ''' </summary>
        Public ReadOnly Property LibraryRootPath As String

        Public Sub New(libraryMetadata As LibraryMetadata,
                       optionSystem As IOptionSystem,
                       presentationHelper As IPresentationHelper,
                       templateRepositoryHelper As TemplateRepositoryHelper,
                       templateRenameService As Services.ITemplateRenameService,
                       templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler,
                       repositoryFolder As IFolder,
                       libraryTemplatesPersistence As LibraryTemplatesPersistence,
                       modifiedTemplateChecker As ModifiedTemplateChecker,
                       templateBackupInfoService As TemplateBackupInfoService)
            MyBase.New(libraryMetadata.FriendlyName, repositoryFolder, libraryTemplatesPersistence, modifiedTemplateChecker, templateBackupInfoService)
            _optionSystem = optionSystem
            _presentationHelper = presentationHelper
            _templateRepositoryHelper = templateRepositoryHelper
            _templateRenameService = templateRenameService
            _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
            _libraryTemplatesPersistence = libraryTemplatesPersistence
            LibraryRootPath = libraryMetadata.Path
        End Sub

        ''' <summary>
        ''' Returns False without changing anything unless the user is admin or integrator. It also
        ''' returns False when the helper builds no template. Each new template gets a fresh GUID as
        ''' its ID and its own folder named by that GUID under TemplatesDirectory, with the stamped
        ''' .potx inside that folder.
        ''' </summary>
        Public Function CreateStaticTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, templateName As String, details As String) As Boolean Implements ITemplateRepository.CreateStaticTemplate
            If Not _optionSystem.IsAdminOrIntegrator Then
                Return False
            End If

            Dim templateId = Guid.NewGuid().ToString()
            Dim folderPath = IO.Path.Combine(TemplatesDirectory.FullName, templateId)
            Dim potxFileName = GeneratePotxFileName()
            Dim potxFilePath = IO.Path.Combine(folderPath, potxFileName)

            Dim newTemplate As Template = _templateRepositoryHelper.CreateStaticTemplate(presentation, templateId, templateName, details, potxFilePath)

            If newTemplate Is Nothing Then
                Return False
            End If

            ' The template is listed, saved and announced only after the helper succeeds, so a
            ' failed creation leaves the saved list as it was. HasNewTemplate fires last, after
            ' the list has been saved.
            Templates.Add(newTemplate)
            SaveTemplateListAndSignalChange()
            RaiseEvent HasNewTemplate()
            Return True
        End Function

        Public Function CreateDynamicTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean Implements ITemplateRepository.CreateDynamicTemplate
            Throw New NotSupportedException
        End Function

        Public Sub CreateDynamicTemplateFromFolder(templateName As String, description As String, folderPath As String) Implements ITemplateRepository.CreateDynamicTemplateFromFolder
            Throw New NotSupportedException
        End Sub
        ''' <summary>
        ''' The backup is taken before the rename service runs, so the pre-rename state is captured
        ''' before anything is altered.
        ''' </summary>
        Public Sub Rename(templateId As String, newName As String, newDetails As String) Implements ITemplateRepository.Rename
            Dim template As Template = GetTemplate(templateId)

            If template.IsDynamic Then
                Throw New NotSupportedException
            End If

            _templateRepositoryHelper.CreateBackup(template)
            _templateRenameService.RenameTemplate(template, newName, newDetails)
            ' The path is read after the rename. The presentation at that path is opened, tagged
            ' by the renamed template and saved, so the file itself is updated before it is moved
            ' to a new name.
            Dim newTemplatePath As String = template.TemplatePath
            _presentationHelper.WithOpenedPresentation(newTemplatePath, Sub(pres)
                                                                            template.TagPresentation(pres)
                                                                            pres.Save()
                                                                        End Sub)

            ' The file gets a freshly stamped name before the list is saved, so the saved list is
            ' written after the template's file manager has been replaced.
            RenamePotxFile(template)
            SaveTemplateListAndSignalChange()
        End Sub

        ''' <summary>
        ''' The backup is made before the helper overwrites the template with the given
        ''' presentation. If the helper reports failure, the method returns False and nothing is
        ''' renamed or saved.
        ''' </summary>
        Public Function ReplaceTemplateWithPresentation(templateId As String, presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean Implements ITemplateRepository.ReplaceTemplateWithPresentation
            _templateRepositoryHelper.CreateBackup(GetTemplate(templateId))
            Dim template As Template = GetTemplate(templateId)

            If Not _templateRepositoryHelper.ReplaceTemplateWithActivePresentation(template, presentation) Then
                Return False
            End If

            ' After a successful replace, the .potx is moved to a new time-stamped name in the
            ' same way as in Rename.
            RenamePotxFile(template)
            SaveTemplateListAndSignalChange()
            Return True
        End Function

        Private Shared Function GeneratePotxFileName() As String
            ' The name uses the current UTC time in the "yyyyMMdd_hhmmss" pattern, giving
            ' LorviLinTemplate_<stamp>.potx.
            Dim timeStamp = DateTime.UtcNow.ToString("yyyyMMdd_hhmmss")
            Dim potxFileName = $"LorviLinTemplate_{timeStamp}.potx"
            Return potxFileName
        End Function

        ''' <summary>
        ''' Moves the current .potx to a newly stamped name inside the same template folder. It then
        ''' replaces the template's FileManager with one built from that folder and name, keeping
        ''' the template's dynamic flag. The move happens first, so if MoveTo throws, the template
        ''' keeps its old file manager.
        ''' </summary>
        Private Sub RenamePotxFile(template As Template)
            Dim potxFileName = GeneratePotxFileName()
            Dim currentPath = template.TemplatePath
            Dim folderPath = IO.Path.Combine(template.TemplateFolder, potxFileName)
            Dim fileInfo As New IO.FileInfo(currentPath)
            fileInfo.MoveTo(folderPath)

            Dim fileManager As New TemplateFileManager(template.IsDynamic, template.TemplateFolder, potxFileName)
            template.FileManager = fileManager
        End Sub

        ''' <summary>
        ''' The helper deletes the template before its entry leaves the in-memory list, and the list
        ''' is saved only after both steps.
        ''' </summary>
        Public Sub Delete(templateId As String) Implements ITemplateRepository.Delete
            Dim template = GetTemplate(templateId)
            _templateRepositoryHelper.Delete(template)
            Templates.Remove(template)
            SaveTemplateListAndSignalChange()
        End Sub

        ''' <summary>
        ''' The helper gets this repository as the source plus the destination's name. This side
        ''' then only saves its own list and signals the change.
        ''' </summary>
        Public Sub Move(templateId As String, destinationRepository As String) Implements ITemplateRepository.Move
            _templateRepositoryHelper.MoveTo(templateId, Me, destinationRepository)
            SaveTemplateListAndSignalChange()
        End Sub

        ''' <summary>
        ''' Unlike the other edits here, restoring saves the list without signalling the
        ''' templates-and-styles change handler.
        ''' </summary>
        Public Sub RestoreTemplate(templateId As String) Implements ITemplateRepository.RestoreTemplate
            Dim template As Template = GetTemplate(templateId)
            _templateRepositoryHelper.Restore(template)
            SaveTemplateList()
        End Sub

        Public Sub SaveTemplateList() Implements ITemplateRepository.SaveTemplateList
            _libraryTemplatesPersistence.Save(Templates)
        End Sub

        ''' <summary>
        ''' Every edit except RestoreTemplate ends here: the list is saved first, and only then are
        ''' PowerPoint templates marked out of date.
        ''' </summary>
        Private Sub SaveTemplateListAndSignalChange()
            SaveTemplateList()
            _templatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
        End Sub

        Public Event HasNewTemplate() Implements ITemplateRepository.HasNewTemplate

    End Class
End Namespace
