' Performs the file-system side of repository edits: restoring, deleting and backing up template
' folders, overwriting a template's potx from a presentation, creating a static template, and
' moving a template between repositories. Restore, delete, backup and creation each build a fresh
' backup object for their template through the backup factory. Guards run first: creation and
' replacement return Nothing or False without rights from the option system, and delete and
' restore throw ErrorMessageException for a template that is open. Callers such as
' GeneralTemplatesRepository update and save the template list afterwards.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileIO
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Language.Messages.PowerPoint
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Templates.Services
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error

Namespace PowerPoint.Templates.Repositories
    Public Class TemplateRepositoryHelper
        ReadOnly _templateBackupFactory As ITemplateBackupFactory
        ReadOnly _templateMoveService As ITemplateMoveService
        ReadOnly _repositoriesProvider As ITemplateRepositoriesProvider
        ReadOnly _optionSystem As IOptionSystem
        ReadOnly _modifiedTemplateChecker As ModifiedTemplateChecker

        Public Sub New(ByVal templateBackupFactory As ITemplateBackupFactory, ByVal templateMoveService As ITemplateMoveService, ByVal repositoriesProvider As ITemplateRepositoriesProvider, ByVal optionSystem As IOptionSystem, modifiedTemplateChecker As ModifiedTemplateChecker)
            _templateBackupFactory = templateBackupFactory
            _templateMoveService = templateMoveService
            _repositoriesProvider = repositoriesProvider
            _optionSystem = optionSystem
            _modifiedTemplateChecker = modifiedTemplateChecker
        End Sub

        Sub Restore(ByVal template As Template)
            If template.IsOpen() Then
                Throw New ErrorMessageException(TemplateManager.CannotRestoreOpenTemplate)
            End If
            ' The backup object built for this template performs the restore; the open-template
            ' check above is the only guard here.
            Dim templateBackup = _templateBackupFactory.Create(template)
            templateBackup.RestoreTemplate()
        End Sub

        Sub Delete(ByVal template As Template)
            TemplateListStateCheck.AssertSingleRunningPowerPointInstance()
            If template.IsOpen() Then
                Throw New ErrorMessageException(TemplateManager.CannotDeleteOpenTemplate)
            End If

            Dim templateBackup = _templateBackupFactory.Create(template)
            Dim presentationPath = template.TemplatePath
            ' The template folder is the parent of its potx path, so
            ' <root>\Id\LorviLinTemplate.potx gives <root>\Id.
            Dim potxFolder = New DirectoryInfo(PathHelper.GetParentPath(presentationPath))
            ' A template the checker reports as new loses its whole folder. For any other template
            ' a backup is made if none exists, then only the files directly in the folder are
            ' deleted (GetFiles does not descend), so the folder and any subfolders stay.
            If _modifiedTemplateChecker.IsTemplateNew(template) Then
                potxFolder.SaferDeleteFolderAndContent()
            Else
                templateBackup.CreateBackupIfNotExists()
                Dim allFilesInFolder = potxFolder.GetFiles()
                allFilesInFolder.ForEach(Sub(fileInfo) FileDeleter.SaferDelete(fileInfo.FullName))
            End If

        End Sub

        ''' <summary>
        ''' Creates a backup only when none exists yet, so repeated calls keep the earliest backup
        ''' rather than overwriting it.
        ''' </summary>
        Sub CreateBackup(ByVal template As Template)
            Dim templateBackup = _templateBackupFactory.Create(template)
            templateBackup.CreateBackupIfNotExists()
        End Sub

        ''' <summary>
        ''' Checks run in this order: rights, zero slides (which shows an error window), a single
        ''' PowerPoint instance, the file existing, then the potx not being open. Only when all pass
        ''' are the thumbnail and modified date reset, the old thumbnail file deleted and the
        ''' presentation saved into the template.
        ''' </summary>
        Friend Function ReplaceTemplateWithActivePresentation(ByVal template As Template, ByVal pres As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
            If Not _optionSystem.IsAdminOrIntegrator Then
                Return False
            End If

            Log.Info("Template replacement : start")
            If pres.Slides.Count = 0 Then
                Dim err = New ErrorWindow(TemplateManager.CouldNotReplaceTemplate, EmptyPresentation)
                err.SaferShowDialogWithOwner()
                Return False
            End If

            TemplateListStateCheck.AssertSingleRunningPowerPointInstance()
            TemplateListStateCheck.AssertTemplateFileExists(template)

            Dim path = template.TemplatePath
            ' Formatted with the template path so the error window names the file that is in use.
            Dim alreadyBeingEditedDetails = String.Format(TemplateManager.TemplateAlreadyBeingEditedDetails, path)
            If TemplateListStateCheck.DisplayErrorWindowIfPotxIsOpen(path, alreadyBeingEditedDetails) Then
                Return False
            End If

            ' Delete thumbnails first (with preexisting copy)

            template.ResetThumbNail()
            template.ResetModifiedDate()
            FileDeleter.SaferDelete(template.ThumbNailPath)
            TemplateListHelper.SaveCopy(template, pres)
            TemplateListHelper.SavePresentations(template)
            Log.Info("Template replacement : success")
            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing without rights, or after an error window when the name is too long.
        ''' Otherwise it creates the folder and an empty template, fills it from the presentation
        ''' and creates an empty backup folder for it.
        ''' </summary>
        Public Function CreateStaticTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, id As String, templateName As String, details As String, filePath As String) As Template
            If Not _optionSystem.IsAdminOrIntegrator Then
                Return Nothing
            End If
            TemplateListStateCheck.AssertSingleRunningPowerPointInstance()
            If TemplateListStateCheck.DisplayErrorWindowIfNameIsTooLong(templateName) Then
                Return Nothing
            End If

            Dim template = TemplateListHelper.CreateEmptyTemplateAndFolder(templateName, id, details, False, filePath)

            TemplateListHelper.CreateTemplateFromPresentation(template, presentation)
            Dim templateBackup = _templateBackupFactory.Create(template)
            templateBackup.CreateEmptyBackupFolder()
            Log.Info("Template creation : success")

            Return template
        End Function

        ''' <summary>
        ''' The destination is looked up by name and created if it does not exist yet, then the move
        ''' service transfers the template out of the given source repository.
        ''' </summary>
        Public Sub MoveTo(ByVal templateId As String, ByVal sourceRepository As ITemplateRepository, ByVal destinationRepositoryName As String)
            Dim destinationRepository = _repositoriesProvider.GetOrCreate(destinationRepositoryName)
            _templateMoveService.Move(templateId, sourceRepository, destinationRepository)
        End Sub

    End Class
End Namespace
