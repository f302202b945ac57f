' Backs the template manager window. It builds one TemplateLocationViewModel per template
' repository, routes their selection and publish requests, and saves modified locations when the
' window closes. The location list is rebuilt whenever the repository provider reports a new
' repository, and existing view models are reused by name so their pending edits survive.
' Publishing opens a separate window, after which each location whose repository was modified is
' told that the attempt is over. Closing is signalled by setting ShouldBeClosed, which any
' location can trigger through the CloseWindow callback it receives.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TOCV3.UI.AgendaWizard
Imports LorviLin.Engine.PowerPoint.Templates
Imports LorviLin.Engine.PowerPoint.Templates.UI
Imports LorviLin.Engine.PowerPoint.Templates.Repositories
Imports LorviLin.Engine.PowerPoint.Templates.UI.MenuItemViewModels
Imports LorviLin.Engine.PowerPoint.Templates.UI.Publish
Imports LorviLin.Engine.Settings.ViewModels
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.Validation.Requirements

Namespace PowerpointToolbox.Templates.UI
    Public Class TemplateManagerViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

        Private ReadOnly _agendaWizardService As IAgendaWizardService
        Private ReadOnly _templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler

        Private ReadOnly _menuViewModelFactory As MenuViewModelFactory
        ''' <summary>
        ''' WithEvents lets OnRepositoryCreated handle RepositoryCreated through its Handles clause.
        ''' </summary>
        Private WithEvents _templateRepositoriesProvider As ITemplateRepositoriesProvider
        Private ReadOnly _templateLibraryRootsHelper As Config.UpdateSystem.ConfigurationFromLibraries.Templates.TemplateLibraryRootsHelper
        Private ReadOnly _optionSystem As Tools.Licensing.IOptionSystem
        Private ReadOnly _templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory

        Private ReadOnly _onlineFileStorageWrapperFactory As Config.UpdateSystem.OnlineFileStorageWrapperFactory

        ''' <summary>
        ''' A plain auto-property that raises no notification of its own; OnLocationToSelect raises
        ''' the change after assigning it.
        ''' </summary>
        Property SelectedTemplateLocationViewModel As TemplateLocationViewModel

        Private _templateLocationViewModels As New List(Of TemplateLocationViewModel)
        Property TemplateLocationViewModels As List(Of TemplateLocationViewModel)
            Get
                Return _templateLocationViewModels
            End Get
            Private Set(value As List(Of TemplateLocationViewModel))
                _templateLocationViewModels = value
                NotifyPropertyChanged(NameOf(TemplateLocationViewModels))
            End Set
        End Property

        ''' <summary>
        ''' Returns the first location in the provider's repository order, or Nothing when the
        ''' provider returned no repositories.
        ''' </summary>
        Public ReadOnly Property CommonTemplatesLocationViewModel As TemplateLocationViewModel
            Get
                Return TemplateLocationViewModels.FirstOrDefault()
            End Get
        End Property

        ''' <summary>
        ''' Runs OnWindowClosing, which saves modified locations and dispatches the change event.
        ''' </summary>
        Property OnWindowClosingCommand As ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(AddressOf OnWindowClosing, True, "Template Manager OnWindowClosing")

        Private _shouldBeClosed As Boolean = False
        Public Property ShouldBeClosed As Boolean
            Get
                Return _shouldBeClosed
            End Get
            Set(value As Boolean)
                _shouldBeClosed = value
                ' The change notification lets whatever observes this view model react to the
                ' close request that CloseWindow raises.
                NotifyPropertiesChanged({NameOf(ShouldBeClosed)})
            End Set
        End Property

        Private ReadOnly _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector
        Private ReadOnly _libraryRootsToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper

        Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application, agendaWizardService As IAgendaWizardService, templatesAndStylesChangeHandler As OfficeAddin.TemplatesAndStylesChange.ITemplatesAndStylesChangeHandler, menuViewModelFactory As MenuViewModelFactory, templateRepositoriesProvider As ITemplateRepositoriesProvider, templateLibraryRootsHelper As Config.UpdateSystem.ConfigurationFromLibraries.Templates.TemplateLibraryRootsHelper, optionSystem As Tools.Licensing.IOptionSystem, templatesPublishRequirementsSequenceFactory As TemplatesPublishRequirementsSequenceFactory, onlineFileStorageWrapperFactory As Config.UpdateSystem.OnlineFileStorageWrapperFactory, modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector, libraryRootsToTemplatesFolderMappingHelper As ILibraryRootsToTemplateFolderMappingHelper)
            Me._application = application
            Me._agendaWizardService = agendaWizardService
            _templatesAndStylesChangeHandler = templatesAndStylesChangeHandler
            Me._menuViewModelFactory = menuViewModelFactory
            Me._templateRepositoriesProvider = templateRepositoriesProvider
            _templateLibraryRootsHelper = templateLibraryRootsHelper
            _optionSystem = optionSystem
            _templatesPublishRequirementsSequenceFactory = templatesPublishRequirementsSequenceFactory
            _onlineFileStorageWrapperFactory = onlineFileStorageWrapperFactory
            _modifiedTemplateRepositoryDetector = modifiedTemplateRepositoryDetector
            _libraryRootsToTemplatesFolderMappingHelper = libraryRootsToTemplatesFolderMappingHelper
            ' Must run after every field is assigned, because building the location view models
            ' uses the provider, the factory and the helpers.
            RefreshTemplateLocationViewModels()
        End Sub

        Private Sub RefreshTemplateLocationViewModels()

            Dim templateRepositories As List(Of ITemplateRepository) = _templateRepositoriesProvider.GetAllRepositories().ToList()
            ' The name rule set receives all repositories, so each location it serves validates
            ' names against the full set.
            Dim templateNameRuleSetFactory = New TemplateNameRuleSetFactory(New Common.PathAndNameValidation.FileSystemNameValidator(), templateRepositories)
            Dim templateDetailsRetriever As New TemplateDetailsFromUserRetriever(templateNameRuleSetFactory)
            TemplateLocationViewModels = templateRepositories.Select(Function(repository)
                                                                         ' Reads the current list before the setter replaces
                                                                         ' it. A repository whose name already has a view
                                                                         ' model keeps that instance and its state, while
                                                                         ' names the provider no longer returns drop out of
                                                                         ' the list.
                                                                         Dim existingModifiedDeletedOrAddedTemplateLocationViewModel As TemplateLocationViewModel = TemplateLocationViewModels.FirstOrDefault(Function(location) location.Name = repository.Name)
                                                                         If (existingModifiedDeletedOrAddedTemplateLocationViewModel IsNot Nothing) Then
                                                                             Return existingModifiedDeletedOrAddedTemplateLocationViewModel
                                                                         End If
                                                                         Return CreateTemplateLocationViewModel(repository, templateDetailsRetriever)
                                                                     End Function).ToList()
            ' Removing each handler before adding it keeps every reused view model at exactly one
            ' subscription per event, however many refreshes happen.
            TemplateLocationViewModels.ForEach(Sub(location)
                                                   RemoveHandler location.SelectMe, AddressOf OnLocationToSelect
                                                   AddHandler location.SelectMe, AddressOf OnLocationToSelect
                                                   RemoveHandler location.RequestedPublish, AddressOf ShowPublishWindow
                                                   AddHandler location.RequestedPublish, AddressOf ShowPublishWindow
                                               End Sub)
        End Sub

        Private Function CreateTemplateLocationViewModel(repository As ITemplateRepository, templateDetailsRetriever As TemplateDetailsFromUserRetriever) As TemplateLocationViewModel
            ' The active presentation is captured when a view model is created, and reused view
            ' models keep the one they were built with.
            Dim presentation = _application.TryGetActivePresentation()
            Dim templateRequirementsHelper = New TemplateRequirementsHelper(repository, presentation, _agendaWizardService)

            ' CloseWindow is passed in as the callback that lets a location close the whole
            ' manager.
            Return New TemplateLocationViewModel(repository, _menuViewModelFactory, AddressOf CloseWindow, presentation, GetTemplateLocationDescription(repository), templateRequirementsHelper, templateDetailsRetriever, _templateLibraryRootsHelper, _optionSystem, _modifiedTemplateRepositoryDetector)
        End Function

        Private Sub ShowPublishWindow()
            ' Repositories are fetched again, so the publish window sees any repository created
            ' since the last refresh.
            Dim templateRepositories As List(Of ITemplateRepository) = _templateRepositoriesProvider.GetAllRepositories().ToList()
            ' Only names are kept, because locations are matched to repositories by name.
            Dim modifiedRepositories As IEnumerable(Of String) = _modifiedTemplateRepositoryDetector.GetModifiedRepositories(templateRepositories).Select(Function(repo) repo.Name)
            Dim publishRequirements As RequirementsSequence = _templatesPublishRequirementsSequenceFactory.GetPublishRequirements()
            Dim publishTemplatesAndStylesWindowViewModel = New PublishTemplatesAndStylesWindowViewModel(_templateLibraryRootsHelper, publishRequirements, templateRepositories.Cast(Of ITemplateRepositoryReader).ToList(), _templatesAndStylesChangeHandler, _onlineFileStorageWrapperFactory, _modifiedTemplateRepositoryDetector, _libraryRootsToTemplatesFolderMappingHelper, _optionSystem)
            Dim publishTemplatesAndStylesWindow = New PublishTemplatesAndStylesWindow(publishTemplatesAndStylesWindowViewModel)

            publishTemplatesAndStylesWindow.SaferShowDialogWithOwner(Nothing)
            ' Runs once the dialog call returns; every location whose name is in the modified set
            ' is told that the publish attempt is over.
            TemplateLocationViewModels.Where(Function(location) modifiedRepositories.Contains(location.Name)).ForEach(Sub(location) location.OnPublishAttemptOver())
        End Sub

        Private Sub OnLocationToSelect(templateLocationViewModel As TemplateLocationViewModel)
            ' Matches by name rather than by reference, so the selection points at the instance
            ' held in the current list.
            Dim templateLocation = TemplateLocationViewModels.FirstOrDefault(Function(location) location.Name = templateLocationViewModel.Name)
            If templateLocation IsNot Nothing Then
                SelectedTemplateLocationViewModel = templateLocation
            End If
            ' Raised even when no match is found, which leaves the previous selection in place.
            NotifyPropertyChanged(NameOf(SelectedTemplateLocationViewModel))
        End Sub

        Private Shared Function GetTemplateLocationDescription(templateRepository As ITemplateRepository) As ITemplateLocationDescription
            ' General repositories get the fixed general description; every other repository is
            ' handled as a library repository and described by its name and library root path.
            If TypeOf templateRepository Is GeneralTemplatesRepository Then
                Return New GeneralTemplateLocationDescription()
            Else
                Dim libraryTemplateRepository = TryCast(templateRepository, LibraryTemplateRepository)
                Return New LibraryTemplateLocationDescription(libraryTemplateRepository.Name, libraryTemplateRepository.LibraryRootPath)
            End If
        End Function

        Private Sub OnWindowClosing()
            ' Only locations flagged IsModified are saved, and when there are none nothing is
            ' written and no change event is dispatched.
            Dim modifiedTemplateLocations = TemplateLocationViewModels.Where(Function(location) location.IsModified).ToList()
            If modifiedTemplateLocations.Count = 0 Then
                Return
            End If

            For Each location In modifiedTemplateLocations
                location.TemplateRepository.SaveTemplateList()
            Next

            ' Dispatched once, after all saves have finished, rather than once per location.
            _templatesAndStylesChangeHandler.DispatchEventIfNeeded()
        End Sub

        Private Sub CloseWindow()
            ' Setting the flag only raises the notification; the window itself is not touched
            ' here.
            ShouldBeClosed = True
        End Sub

        Private Sub OnRepositoryCreated() Handles _templateRepositoriesProvider.RepositoryCreated
            ' A newly created repository triggers a full rebuild, which adds its location and
            ' reuses the others.
            RefreshTemplateLocationViewModels()
        End Sub
    End Class
End Namespace
