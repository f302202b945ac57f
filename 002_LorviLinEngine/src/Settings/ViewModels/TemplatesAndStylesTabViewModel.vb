Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.UpdateSystem
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.PowerPoint.Templates.UI.Publish
Imports LorviLin.Engine.TemplatesAndStyles.Infra
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.UserPrompts

Namespace Settings.ViewModels
    ''' <summary>
    ''' The templates and styles tab of the settings: it holds the services that read, publish and
    ''' watch the template repositories of the library roots, for the tab's view.
    ''' </summary>
    Public Class TemplatesAndStylesTabViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _effectiveSettings As IEffectiveSettings
        Private ReadOnly _localPathBrowser As LocalPathBrowser
        Private ReadOnly _templateRepositoriesProvider As ITemplateRepositoryReadersProvider
        Private ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper
        Private ReadOnly _templatesAndStylesChangeHandler As TemplatesAndStylesChangeHandler
        Private ReadOnly _userPromptService As IUserPromptService
        Private ReadOnly _onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory
        Private ReadOnly _templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory
        Private ReadOnly _templatesAndStylesOutdatedEventProcessor As TemplatesAndStylesOutdatedEventProcessor
        Private ReadOnly _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector
        Private ReadOnly _libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper
        Private ReadOnly _optionSystem As IOptionSystem

        Public Sub New(effectiveSettings As IEffectiveSettings,
                       localPathBrowser As LocalPathBrowser,
                       templateRepositoriesProvider As ITemplateRepositoryReadersProvider,
                       templateLibraryRootsHelper As TemplateLibraryRootsHelper,
                       templatesAndStylesChangeHandler As TemplatesAndStylesChangeHandler,
                       userPromptService As IUserPromptService,
                       onlineFileStorageWrapperFactory As OnlineFileStorageWrapperFactory,
                       templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory,
                       templatesAndStylesOutdatedEventProcessor As TemplatesAndStylesOutdatedEventProcessor,
                       modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector,
                       libraryRootToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper,
                       optionSystem As IOptionSystem)
            _effectiveSettings = effectiveSettings
            _localPathBrowser = localPathBrowser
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
    End Class
End Namespace
