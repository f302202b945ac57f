' Holds the services the template manager needs and builds its view model on demand. The
' constructor only stores its eleven dependencies. Create passes the same instances into a new
' TemplateManagerViewModel on every call, so all view models from one factory share them. No
' dependency is checked for Nothing, so a missing one surfaces only inside the view model.
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.UI.Publish
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AgendaWizard
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Settings.ViewModels

Namespace PowerPoint.Templates.UI
Public Class TemplateManagerViewModelFactory

    ''' <summary>
    ''' Each field is assigned once in the constructor and never replaced, which lets Create reuse
    ''' them for every view model.
    ''' </summary>
    Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application
    Private ReadOnly _agendaWizardService As IAgendaWizardService
    Private ReadOnly _templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler
    Private ReadOnly _templateRepositoriesProvider As ITemplateRepositoriesProvider
    Private ReadOnly _menuViewModelFactory As MenuViewModelFactory
    Private ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper
    Private ReadOnly _optionSystem As IOptionSystem
    Private ReadOnly _templatesPublishRequirementsFactory As TemplatesPublishRequirementsSequenceFactory
    Private ReadOnly _onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory
    Private ReadOnly _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector
    Private ReadOnly _libraryRootsToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper


    ''' <summary>
    ''' Receives the PowerPoint application and the template, agenda, settings, publishing and
    ''' storage services. Values are copied into fields without validation.
    ''' </summary>
    Sub New(application As Microsoft.Office.Interop.PowerPoint.Application,
            agendaWizardService As IAgendaWizardService,
            templatesAndStylesChangeHandler As ITemplatesAndStylesChangeHandler,
            templateRepositoriesProvider As ITemplateRepositoriesProvider,
            menuViewModelFactory As MenuViewModelFactory,
            templateLibraryRootsHelper As TemplateLibraryRootsHelper,
            optionSystem As IOptionSystem,
            templatesPublishRequirementsFactory As TemplatesPublishRequirementsSequenceFactory,
            onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory,
            modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector,
            libraryRootsToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper)

        _application = application
        _agendaWizardService = agendaWizardService
        _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
        _templateRepositoriesProvider = templateRepositoriesProvider
        _menuViewModelFactory = menuViewModelFactory
        _templateLibraryRootsHelper = templateLibraryRootsHelper
        _optionSystem = optionSystem
        _templatesPublishRequirementsFactory = templatesPublishRequirementsFactory
        _onlineFileStorageWrapperFactory = onlineFileStorageWrapperFactory
        _modifiedTemplateRepositoryDetector = modifiedTemplateRepositoryDetector
        _libraryRootsToTemplatesFolderMappingHelper = libraryRootsToTemplatesFolderMappingHelper
    End Sub

    ''' <summary>
    ''' Returns a new view model per call, so callers that need one shared instance must keep the
    ''' result themselves.
    ''' </summary>
    Function Create() As TemplateManagerViewModel
        ' Arguments are positional and put the menu factory ahead of the repositories provider,
        ' the reverse of this class's constructor. Any reordering must follow
        ' TemplateManagerViewModel's parameter list, not the one above.
        Return New TemplateManagerViewModel(_application,
                                            _agendaWizardService,
                                            _templatesAndStylesChangeHandler,
                                            _menuViewModelFactory,
                                            _templateRepositoriesProvider,
                                            _templateLibraryRootsHelper,
                                            _optionSystem,
                                            _templatesPublishRequirementsFactory,
                                            _onlineFileStorageWrapperFactory,
                                            _modifiedTemplateRepositoryDetector,
                                            _libraryRootsToTemplatesFolderMappingHelper)
    End Function

End Class
End Namespace
