' Provides the editable repository for the general template set, adding creation, rename,
' replacement, deletion, moving, restoring, default selection and reordering to the read-only base
' class. Rename, replace and delete look the template up by id through GetTemplate and hand file
' and backup work to TemplateRepositoryHelper. They then update the shared TemplateList, save it
' and tell the change handler that PowerPoint templates are out of date. Rename and replace take a
' backup through CreateBackup before anything is changed. Static creation also raises
' HasNewTemplate once the new entry is in the list and saved.
Imports LorviLin.Common
Imports LorviLin.Common.Language.Messages.PowerPoint
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.Creator
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList.DynamicTemplateEditionHelper
Imports LorviLin.Engine.PowerPoint.Templates.Services
Imports LorviLin.Engine.PowerPoint.TOCV3.Helper
Imports LorviLin.Engine.PowerPoint.TemplateWizard
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Repositories

    ''' <summary>
    ''' Writable counterpart to GeneralTemplatesRepositoryReader; the TemplateList it edits is the
    ''' one passed to the base constructor, so reads and writes share the same list.
    ''' </summary>
    Public Class GeneralTemplatesRepository
        Inherits GeneralTemplatesRepositoryReader
        Implements ITemplateRepository, IWithDefaultItem, IWithShiftableItems

        ''' <summary>
        ''' TemplateRepositoryReadersProvider always lists a library with this name first and
        ''' compares names against it to decide which reader type to build.
        ''' </summary>
        Friend Shared ReadOnly RepositoryName As String = TemplateManager.GeneralTemplates

        Private ReadOnly _templateRenameService As ITemplateRenameService
        Private ReadOnly _templateRepositoryHelper As TemplateRepositoryHelper

        Public Sub New(ByVal templateList As ITemplateList,
                       ByVal templateRenameService As ITemplateRenameService,
                       ByVal templateRepositoryHelper As TemplateRepositoryHelper,
                       modifiedTemplateChecker As ModifiedTemplateChecker,
                       templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler,
                       templateBackupInfoService As TemplateBackupInfoService
                       )
            MyBase.New(templateList, modifiedTemplateChecker, templateBackupInfoService, templatesAndStylesChangeHandler)
            _templateRepositoryHelper = templateRepositoryHelper
            _templateRenameService = templateRenameService
        End Sub

        Public Event HasNewTemplate() Implements ITemplateRepository.HasNewTemplate

        ''' <summary>
        ''' Returns False with nothing changed when the name is already taken or the helper returns
        ''' Nothing, which happens when the option system does not report admin or integrator rights
        ''' or the name is too long; only a built template is added, saved, signalled and announced.
        ''' </summary>
        Public Function CreateStaticTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation, templateName As String, details As String) As Boolean Implements ITemplateRepository.CreateStaticTemplate
            TemplateListStateCheck.AssertTemplatesFolderExists()
            If TemplateListStateCheck.DisplayErrorWindowIfTemplateNameAlreadyExists(templateName) Then
                Return False
            End If


            ' Each template gets its own folder, named by an id built from the template name,
            ' holding one file with the fixed name LorviLinTemplate.potx.
            Dim id = TemplateListHelper.BuildTemplateId(templateName)
            ' For an id of Sales the path becomes <templates root>\Sales\LorviLinTemplate.potx;
            ' the helper creates the folder itself later, in CreateEmptyTemplateAndFolder.
            Dim filePath = IO.Path.Combine(Common.Config.FileSystem.PowerPointTemplates(True), id, "LorviLinTemplate.potx")
            Dim template = _templateRepositoryHelper.CreateStaticTemplate(presentation, id, templateName, details, filePath)
            If template Is Nothing Then
                Return False
            End If

            ' The entry is added before saving so that the persisted list contains it, and
            ' HasNewTemplate is raised last, once the saved list already holds the template.
            TemplateList.AddTemplateToList(template)
            TemplateList.UpdateListsAndSave()
            TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
            RaiseEvent HasNewTemplate()
            Return True
        End Function

        ''' <summary>
        ''' Builds a configuration from the presentation and passes it to
        ''' DynamicTemplateFromPresentationCreator, returning Create's result unchanged; agenda
        ''' storage layouts are hidden and the out-of-date signal is sent before Create runs,
        ''' whatever it returns.
        ''' </summary>
        Public Function CreateDynamicTemplate(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean Implements ITemplateRepository.CreateDynamicTemplate
            Dim templateConfigurationFromPresentation = New DynamicTemplateConfigurationFromPresentation(presentation)
            Dim configurationDto As ConfigurationDTO = templateConfigurationFromPresentation.Build()
            Dim dynamicTemplateCreator As New DynamicTemplateFromPresentationCreator(configurationDto)

            AgendaMasterVisibilityUpdater.HideAgendaStorageLayouts(presentation)
            TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()

            Return dynamicTemplateCreator.Create()
        End Function

        ''' <summary>
        ''' Delegates to CreateFromFolder and then signals; unlike static creation it neither adds
        ''' to TemplateList here nor raises HasNewTemplate.
        ''' </summary>
        Public Sub CreateDynamicTemplateFromFolder(templateName As String, description As String, folderPath As String) Implements ITemplateRepository.CreateDynamicTemplateFromFolder
            CreateFromFolder(templateName, description, folderPath)
            TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
        End Sub

        Public Sub Rename(templateId As String, newName As String, newDetails As String) Implements ITemplateRepository.Rename
            Dim template = GetTemplate(templateId)
            ' The backup is taken before the rename service runs, so the state before the rename
            ' is kept if no backup existed yet.
            _templateRepositoryHelper.CreateBackup(template)
            _templateRenameService.RenameTemplate(template, newName, newDetails)
            SaveTemplateListAndSignalChange()
        End Sub

        ''' <summary>
        ''' Returns False when the helper refuses the replacement (no admin or integrator rights, an
        ''' empty presentation, or the potx already open); the backup has been taken by then in
        ''' every case.
        ''' </summary>
        Public Function ReplaceTemplateWithPresentation(templateId As String, presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean Implements ITemplateRepository.ReplaceTemplateWithPresentation
            _templateRepositoryHelper.CreateBackup(GetTemplate(templateId))
            Dim template = GetTemplate(templateId)

            If Not _templateRepositoryHelper.ReplaceTemplateWithActivePresentation(template, presentation) Then
                Return False
            End If

            ' Runs before the save so any change to the default entry is written in the same save
            ' as the replacement.
            TemplateList.GetTemplateListDefault().ResetAsDefaultIfNeeded(template)
            SaveTemplateListAndSignalChange()
            Return True
        End Function

        Public Sub Delete(templateId As String) Implements ITemplateRepository.Delete
            Dim template = GetTemplate(templateId)
            ' Files are deleted first, then the list entry is removed, then the list is saved; if
            ' the helper throws, for example because the template is open, the entry stays in the
            ' list.
            _templateRepositoryHelper.Delete(template)
            TemplateList.RemoveTemplateFromLists(template)
            SaveTemplateListAndSignalChange()
        End Sub

        Public Sub Move(templateId As String, destinationRepository As String) Implements ITemplateRepository.Move
            ' The helper resolves the destination by name, creating it if needed, and the move
            ' service transfers the template; this repository's list is saved afterwards.
            _templateRepositoryHelper.MoveTo(templateId, Me, destinationRepository)
            SaveTemplateListAndSignalChange()
        End Sub

        Public Sub RestoreTemplate(templateId As String) Implements ITemplateRepository.RestoreTemplate
            Dim template = GetTemplate(templateId)
            _templateRepositoryHelper.Restore(template)
            ' Saves the list but sends no out-of-date signal, unlike the other edits.
            SaveTemplateList()
        End Sub

        Public Sub SetAsDefault(templateId As String) Implements IWithDefaultItem.SetAsDefault
            TemplateList.SetAsDefault(templateId)
            ' Sends the default-changed signal in addition to the general out-of-date signal sent
            ' by the save step.
            TemplatesAndStylesChangeHandler.SignalPowerPointDefaultTemplateHasChanged()
            SaveTemplateListAndSignalChange()
        End Sub

        Public Sub ShiftItemInList(itemId As String, shiftDirection As ShiftDirection) Implements IWithShiftableItems.ShiftItemInList
            TemplateList.MoveTemplate(itemId, shiftDirection)
            ' Sends the order-changed signal in addition to the general out-of-date signal sent by
            ' the save step.
            TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOrderHasChanged()
            SaveTemplateListAndSignalChange()
        End Sub

        Public Sub SaveTemplateList() Implements ITemplateRepository.SaveTemplateList
            TemplateList.Save()
        End Sub

        ''' <summary>
        ''' Shared final step of most edits: persist the list first, then notify.
        ''' </summary>
        Private Sub SaveTemplateListAndSignalChange()
            SaveTemplateList()
            TemplatesAndStylesChangeHandler.SignalPowerPointTemplatesOutOfDate()
        End Sub
    End Class
End Namespace
