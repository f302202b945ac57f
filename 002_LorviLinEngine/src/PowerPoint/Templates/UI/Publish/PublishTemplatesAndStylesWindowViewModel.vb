' View model for the window that publishes pending template and style changes under a description
' the user types. The list of items to publish is rebuilt on every read. It takes rows from the
' change handler's pending flags, followed by the new, modified and deleted templates of each
' repository. Only the description text box carries validation, and it alone drives HasErrors.
' When the action button fires, the modified repositories are gathered and a publisher is built
' from the description and the shared services. On success the change handler is told that
' everything is up to date. Cancel only sets ShouldBeClosed.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.Templates.UI.Publish
Public Class PublishTemplatesAndStylesWindowViewModel
    Inherits BaseWindowWithValidationViewModel

    Private Const LogTemplatesAndStylesPublish As String = "[Templates and Styles Publish]"

    Private ReadOnly _templatesLibraryRootsHelper As TemplateLibraryRootsHelper
    Private ReadOnly _templateRepositories As List(Of ITemplateRepositoryReader)
    Private ReadOnly _templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
    Private ReadOnly _onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory
    Private ReadOnly _templatesPublishRequirementsSequence As RequirementsSequence
    ''' <summary>
    ''' Backing field for ShouldBeClosed; it is written only through the property setter, which
    ''' raises the change notification.
    ''' </summary>
    Private _shouldBeClosed As Boolean

    Private ReadOnly _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector
    Private ReadOnly _libraryRootsToTemplateFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper
    Private ReadOnly _optionSystem As IOptionSystem

    Public ReadOnly Property ItemsToPublish As ObservableCollection(Of IModifiedItemViewModel)
        Get
            ' A new list and a new observable collection are built on each read, so a caller sees
            ' the handler's current flags only by reading the property again.
            Dim modifiedItems As New List(Of IModifiedItemViewModel)()
            ' Category rows come in a fixed order: Excel themes, Word templates, then PowerPoint
            ' table styles, default template and template order, each added only when its pending
            ' flag is set.
            If _templatesAndStylesChangeHandler.HasPendingExcelThemesChanges Then
                Dim modifiedExcelThemes As ModifiedItemViewModel = New ModifiedItemViewModel(Messages.SettingsWindow.Customization.ExcelThemes, PublishIconType.Excel)
                modifiedItems.Add(modifiedExcelThemes)
            End If
            If _templatesAndStylesChangeHandler.HasPendingWordTemplatesChanges Then
                Dim modifiedExcelThemes As ModifiedItemViewModel = New ModifiedItemViewModel(Messages.SettingsWindow.Customization.WordTemplates, PublishIconType.Word)
                modifiedItems.Add(modifiedExcelThemes)
            End If
            If _templatesAndStylesChangeHandler.HasPendingPowerPointTableStylesChanges Then
                Dim modifiedPowerPointTableStyles As ModifiedItemViewModel = New ModifiedItemViewModel(Messages.SettingsWindow.Customization.PowerPointTableStyles, PublishIconType.PowerPoint)
                modifiedItems.Add(modifiedPowerPointTableStyles)
            End If
            If _templatesAndStylesChangeHandler.HasPendingPowerPointDefaultTemplateChanges Then
                Dim modifiedPowerPointDefaultTemplate As ModifiedItemViewModel = New ModifiedItemViewModel(Messages.SettingsWindow.Customization.PowerPointDefaultTemplate, PublishIconType.PowerPoint)
                modifiedItems.Add(modifiedPowerPointDefaultTemplate)
            End If
            If _templatesAndStylesChangeHandler.HasPendingPowerPointTemplatesOrderChanges Then
                Dim modifiedPowerPointTemplatesOrder As ModifiedItemViewModel = New ModifiedItemViewModel(Messages.SettingsWindow.Customization.PowerPointTemplatesOrder, PublishIconType.PowerPoint)
                modifiedItems.Add(modifiedPowerPointTemplatesOrder)
            End If
            ' Per-template rows follow the category rows in the order of the repository list. For
            ' example, a repository with one edited and one deleted template adds two rows: the
            ' edited one first, then the deleted one.
            modifiedItems.AddRange(_templateRepositories.SelectMany(AddressOf GetTemplatesItemsToPublish))
            Return modifiedItems.ToObservableCollection()
        End Get
    End Property

    ''' <summary>
    ''' Wraps new or modified templates as modified rows and deleted templates as deleted rows, both
    ''' labelled with the template's short name and the repository name.
    ''' </summary>
    Private Function GetTemplatesItemsToPublish(repository As ITemplateRepositoryReader) As IEnumerable(Of ModifiedPowerPointTemplateViewModel)
        Dim newOrModifiedTemplatesInRepository As IEnumerable(Of ModifiedPowerPointTemplateViewModel) = _
            _modifiedTemplateRepositoryDetector.GetNewOrModifiedTemplatesToPublish(repository) _
            .Select(Function(template) New ModifiedPowerPointTemplateViewModel(template.ShortName, repository.Name))
        Dim deletedTemplatesInRepository As IEnumerable(Of DeletedPowerPointTemplateViewModel) = _
            _modifiedTemplateRepositoryDetector.GetDeletedTemplatesToPublish(repository) _
            .Select(Function(template) New DeletedPowerPointTemplateViewModel(template.ShortName, repository.Name))
        ' Concat is lazy, so the detector's queries run only when the result is enumerated, which
        ' AddRange does at once.
        Return newOrModifiedTemplatesInRepository.Concat(deletedTemplatesInRepository)
    End Function

    Public Overrides ReadOnly Property HasErrors As Boolean
        Get
            ' Only the description box's errors count here; an empty list of items to publish does
            ' not by itself produce an error.
            Return DescriptionTextBoxViewModel.HasErrors
        End Get
    End Property

    Public Property DescriptionTextBoxViewModel As TextBoxWithFocusViewModel

    Public Property ShouldBeClosed As Boolean
        Get
            Return _shouldBeClosed
        End Get
        Set
            _shouldBeClosed = Value
            ' Notifies even when the value does not change, because the setter has no equality
            ' check.
            NotifyPropertyChanged("ShouldBeClosed")
        End Set
    End Property

    Public Sub New(templatesLibraryRootsHelper As TemplateLibraryRootsHelper,
                   templatesPublishRequirementsSequence As RequirementsSequence,
                   templateRepositories As List(Of ITemplateRepositoryReader),
                   templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler,
                   onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory,
                   modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector,
                   libraryRootsToTemplateFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper,
                   optionSystem As IOptionSystem)

        ' Instantiate command.
        CancelCommand = New ActionCommand(AddressOf CloseWindow, True, "Cancel Publish templates and styles changes")

        ' The repository list is stored by reference, so later changes the caller makes to it show
        ' up in ItemsToPublish and in the publish step.
        _templatesLibraryRootsHelper = templatesLibraryRootsHelper
        _templatesPublishRequirementsSequence = templatesPublishRequirementsSequence
        _templateRepositories = templateRepositories
        _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
        _onlineFileStorageWrapperFactory = onlineFileStorageWrapperFactory
        _modifiedTemplateRepositoryDetector = modifiedTemplateRepositoryDetector
        _libraryRootsToTemplateFolderMappingHelper = libraryRootsToTemplateFolderMappingHelper
        _optionSystem = optionSystem

        ' The description must pass both rules: it must not be empty, and
        ' LocalOrOnlineNameValidator must accept it as a legal name.
        Dim textValidationRuleSet As TextValidationRuleSet = _
            New TextValidationRuleSet(
                    {
                        New TextIsNotEmpty(Messages.Instance.CustomizationExchange.DescriptionCannotBeEmpty),
                        New FileNameIsLegal(New LocalOrOnlineNameValidator())
                    }
            )

        Dim textValidationSingleSet As New SingleDataValidation(textValidationRuleSet)

        ' Must be created before AddHandlers, which hooks this instance's error events; reversing
        ' the order would hook Nothing.
        DescriptionTextBoxViewModel = New TextBoxWithFocusViewModel(textValidationSingleSet)

        AddHandlers()
    End Sub

    Private Sub AddHandlers()
        ' Subscribes through the base class to the description box's error changes, which feed
        ' HasErrors.
        HookOnErrorsChangedEvent(DescriptionTextBoxViewModel)
    End Sub

    Public Property CancelCommand As ICommand

    Private Sub CloseWindow()
        ShouldBeClosed = True
    End Sub

    Protected Overrides Sub ActionButtonCallback()
        Log.Info($"{LogTemplatesAndStylesPublish} Clicked on publish and entered name {DescriptionTextBoxViewModel.Text}")

        ' Only repositories the detector reports as modified reach the publisher; unchanged ones
        ' are left out.
        Dim repositoriesModified As List(Of ITemplateRepositoryReader) = _modifiedTemplateRepositoryDetector.GetModifiedRepositories(_templateRepositories)

        ' A new publisher is built on each click and takes the description text as it stands at
        ' click time.
        Dim templatesAndStylesPublisher = New TemplatesAndStylesPublisher(_templatesLibraryRootsHelper,
                                                                          DescriptionTextBoxViewModel.Text,
                                                                          _onlineFileStorageWrapperFactory,
                                                                          _templatesAndStylesChangeHandler,
                                                                          _libraryRootsToTemplateFolderMappingHelper,
                                                                          _optionSystem)

        ' The outcome comes back as a flag; a false result causes nothing further in this method.
        Dim publishSucceeds = templatesAndStylesPublisher.TryPublishTemplateChanges(repositoriesModified,
                                                                                    _templatesPublishRequirementsSequence)

        If publishSucceeds Then
            ' Pending state is cleared only after a successful publish, so after a failure the
            ' changes stay pending and listed.
            _templatesAndStylesChangeHandler.SignalAllIsUpToDate()
        End If
    End Sub

    Protected Overrides Sub ValidateAllFields()
        ' The description box is the only field validated, matching HasErrors, which reads only
        ' its errors.
        DescriptionTextBoxViewModel.Validate()
    End Sub

End Class
End Namespace
