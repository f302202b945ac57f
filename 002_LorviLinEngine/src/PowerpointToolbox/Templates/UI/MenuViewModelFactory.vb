' Builds the menu of actions for one template, choosing items by whether the template is static or
' dynamic, by the role flags from the option system, and by what the template repository supports.
' CreateTemplateMenuViewModel is the only entry point. The constructor only stores the
' collaborators that are passed on to the menu item view models, and the private helper turns each
' presentation name of a dynamic template into its edit item.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.PowerPoint.Templates
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.UI.MenuItemViewModels
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.UserPrompts

Namespace PowerpointToolbox.Templates.UI
    Public Class MenuViewModelFactory
        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
        Private ReadOnly _staticTemplateEditorProvider As StaticTemplateEditorProvider
        Private ReadOnly _dynamicTemplateEditorProvider As DynamicTemplateEditorProvider
        Private ReadOnly _userPromptService As IUserPromptService
        Private ReadOnly _dynamicTemplateContentHelper As IDynamicTemplateContentHelper
        Private ReadOnly _optionSystem As IOptionSystem
        Private ReadOnly _libraryRootsController As TemplateLibraryRootsHelper

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application,
                        staticTemplateEditorProvider As StaticTemplateEditorProvider,
                        dynamicTemplateEditorProvider As DynamicTemplateEditorProvider,
                        userPromptService As IUserPromptService,
                        dynamicTemplateContentHelper As IDynamicTemplateContentHelper,
                        optionSystem As IOptionSystem,
                        libraryRootsController As TemplateLibraryRootsHelper)
            _application = application
            _staticTemplateEditorProvider = staticTemplateEditorProvider
            _dynamicTemplateEditorProvider = dynamicTemplateEditorProvider
            _userPromptService = userPromptService
            _dynamicTemplateContentHelper = dynamicTemplateContentHelper
            _optionSystem = optionSystem
            _libraryRootsController = libraryRootsController
        End Sub

        Public Function CreateTemplateMenuViewModel(template As Template, templateRepository As ITemplateRepository,
                                                    closeWindowAction As Action, templateDetailsFromUserRetriever As ITemplateDetailsFromUserRetriever) As TemplateMenuViewModel
            ' We need to access the count of templates when defining restore and delete options !
            ' Because if the template is not custom (= modified) and is the last one, then we must hide delete and restore functionalities

            Dim menuItemList = New TemplateMenuViewModel
            ' Read once here and captured by the delete predicate below, so the value does not
            ' change if templates are added or removed while the menu is open.
            Dim templatesCount = templateRepository.GetTemplatesCount()

            ' Gates both the replace item for static templates and the restore and delete items
            ' further down; moving uses the broader IsAdminOrIntegrator check instead.
            Dim isAdminWithPreviewOrIntegrator As Boolean = _optionSystem.IsAdminWithPreviewOrIntegrator
            If Not template.IsDynamic Then 'Edit static template
                If isAdminWithPreviewOrIntegrator Then
                    Dim replaceVm As New ReplaceTemplateMenuItemViewModel(
                        templateRepository, _application.TryGetActivePresentation(), template)
                    menuItemList.AddMenuItemAndListen(replaceVm)
                End If

                'Details
                menuItemList.AddMenuItem(New EditStaticTemplateMenuItemViewModel(
                                                 closeWindowAction, _staticTemplateEditorProvider, template))
            Else
                Dim templatePresentations = _dynamicTemplateContentHelper.GetTemplatePresentations(template.TemplateFolder)
                ' Select is deferred, so an edit item is created for each presentation name every
                ' time this sequence is enumerated, not once here.
                Dim templatePresentationsVms = templatePresentations.Select(
                    Function(name) ToEditDynamicTemplateMenuItemViewModel(name, template, templateRepository, closeWindowAction)
                ).Cast(Of IMenuItemViewModel)()
                menuItemList.AddMenuItem(New EditDefaultPresentationsMenuItemViewModel(templatePresentationsVms))

                menuItemList.AddMenuItem(New EditConfigurationJsonTemplateMenuItemViewModel(_dynamicTemplateEditorProvider, template))
            End If

            'Moving booster
            If _optionSystem.IsAdminOrIntegrator() Then
                menuItemList.AddMenuItemAndListen(
                                New MoveTemplateMenuItemViewModel(templateRepository, template, _libraryRootsController))
            End If

            'rename
            Dim renameVm = New RenameTemplateMenuItemViewModel(
                templateRepository, templateDetailsFromUserRetriever, template)
            menuItemList.AddMenuItemAndListen(renameVm)

            'Set as default
            Dim templateRepoAsDefaultDefinition = TryCast(templateRepository, IWithDefaultItem)
            ' Dynamic templates never get this item, and neither does a repository that does not
            ' implement IWithDefaultItem. The flag passed to the item is the inverse of IsDefault.
            If Not template.IsDynamic AndAlso templateRepoAsDefaultDefinition IsNot Nothing Then
                Dim setAsDefaultViewModel = New SetTemplateAsDefaultMenuItemViewModel(
                    templateRepoAsDefaultDefinition, Not template.IsDefault, template)
                menuItemList.AddMenuItemAndListen(setAsDefaultViewModel)
            End If

            If isAdminWithPreviewOrIntegrator Then
                'restore
                Dim modified = templateRepository.HasTemplateBeenModified(template.ID)
                Dim restoreVM = New RestoreTemplateMenuItemViewModel(
                    templateRepository, modified,
                    template)
                menuItemList.AddMenuItemAndListen(restoreVM)

                'Delete
                Dim isCustomTemplateNotLast = templateRepository.GetType() = GetType(GeneralTemplatesRepository)
                Dim deleteVM = New DeleteTemplateMenuItemViewModel(
                    templateRepository,
                    Function() Not isCustomTemplateNotLast OrElse templatesCount > 1,
                    _userPromptService,
                    template)
                menuItemList.AddMenuItemAndListen(deleteVM)
            End If
            Return menuItemList
        End Function

        Private Function ToEditDynamicTemplateMenuItemViewModel(
            presentationName As String, template As Template,
            templateRepository As ITemplateRepository,
            closeWindowAction As Action) As ILeafMenuItemViewModel

            ' The edit item gets the parent directory of TemplatePath as its folder, together with
            ' the presentation name.
            Dim folderPath = PathHelper.GetParentPath(template.TemplatePath)
            Return New EditDynamicTemplateMenuItemViewModel(templateRepository, _dynamicTemplateEditorProvider, folderPath,
                                                            presentationName, closeWindowAction)
        End Function
    End Class
End Namespace
