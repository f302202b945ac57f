' Keeps the ten services that a settings view model needs and builds a new SettingsViewModel from
' them whenever Create is called. Every collaborator is passed in once through the constructor and
' held in read-only fields. As a result, each view model produced receives the same shared
' instances rather than copies made per call. The factory itself does no work beyond storing and
' forwarding, so any rule about how these services combine lives in SettingsViewModel. Callers
' that need settings state should ask this factory instead of assembling the arguments themselves,
' keeping that argument list in one place.
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.UI.Publish
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.TemplatesAndStyles.Infra

Namespace PowerPoint.Templates.UI
Public Class SettingsViewModelFactory

    Private ReadOnly _templateRepositoriesProvider As ITemplateRepositoryReadersProvider,
                     _templateLibraryRootsHelper As TemplateLibraryRootsHelper,
                     _templatesAndStylesChangeHandler As TemplatesAndStylesChangeHandler,
                     _userPromptService As IUserPromptService,
                     _onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory,
                     _templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory,
                     _templatesAndStylesOutdatedEventProcessor As TemplatesAndStylesOutdatedEventProcessor,
                     _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector,
                     _libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper,
                     _optionSystem As IOptionSystem

    ''' <summary>
    ''' Each argument is stored as given, with no check for Nothing. A missing service therefore
    ''' surfaces only when a created view model uses it.
    ''' </summary>
    Public Sub New(templateRepositoriesProvider As ITemplateRepositoryReadersProvider, templateLibraryRootsHelper As TemplateLibraryRootsHelper, templatesAndStylesChangeHandler As TemplatesAndStylesChangeHandler, userPromptService As IUserPromptService, onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory, templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory, templatesAndStylesOutdatedEventProcessor As TemplatesAndStylesOutdatedEventProcessor, modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector, libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper, optionSystem As IOptionSystem)
        _templateRepositoriesProvider = templateRepositoriesProvider
        _templateLibraryRootsHelper = templateLibraryRootsHelper
        _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
        _userPromptService = userPromptService
        _onlineFileStorageWrapperFactory = onlineFileStorageWrapperFactory
        _templatesPublishRequirementsSequenceFactory = templatesPublishRequirementsSequenceFactory
        _templatesAndStylesOutdatedEventProcessor = templatesAndStylesOutdatedEventProcessor
        _modifiedTemplateRepositoryDetector = modifiedTemplateRepositoryDetector
        _libraryRootToTemplatesFolderMappingHelper = libraryRootToTemplatesFolderMappingHelper
        _optionSystem = optionSystem
    End Sub

    ''' <summary>
    ''' Nothing is cached: each call yields a fresh SettingsViewModel, and two such view models
    ''' share only the services held here.
    ''' </summary>
    Public Function Create() As SettingsViewModel
        ' The arguments are positional and must follow the parameter order of SettingsViewModel's
        ' constructor; adding a service means extending the fields, this constructor and this call
        ' together.
        Return New SettingsViewModel(_templateRepositoriesProvider,
                                     _templateLibraryRootsHelper,
                                     _templatesAndStylesChangeHandler,
                                     _userPromptService,
                                     _onlineFileStorageWrapperFactory,
                                     _templatesPublishRequirementsSequenceFactory,
                                     _templatesAndStylesOutdatedEventProcessor,
                                     _modifiedTemplateRepositoryDetector,
                                     _libraryRootToTemplatesFolderMappingHelper,
                                     _optionSystem)
    End Function
End Class
End Namespace
