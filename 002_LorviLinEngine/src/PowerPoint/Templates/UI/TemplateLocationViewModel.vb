' Acts as the view model for one template location in the template manager. It wraps a template
' repository, rebuilds a list of per-template view models from it, and exposes commands that add,
' create or move templates. Creation, moving, menu changes and the repository's HasNewTemplate
' event all go through MarkModifiedAndRefreshView, which sets the modified flag, raises
' notifications and rebuilds the list. Publishing is handed outward: the publish command only
' raises RequestedPublish, and the owner calls OnPublishAttemptOver afterwards so the list and
' pending state are re-read.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.List
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.OfficeAddin.TemplatesAndStylesChange
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList.ViewModels
Imports LorviLin.Engine.PowerPoint.Templates.DynamicTemplates.TemplateList.Views
Imports LorviLin.Engine.PowerPoint.Templates.UI.MenuItemViewModels
Imports LorviLin.Engine.PowerPoint.Templates.UI.Publish
Imports LorviLin.Engine.PowerpointToolbox.Templates
Imports LorviLin.Engine.PowerpointToolbox.Templates.UI
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.Validation
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.Templates.UI
Public Class TemplateLocationViewModel
    Inherits NotifyPropertyChangedBase

    Private ReadOnly _menuViewModelFactory As MenuViewModelFactory
    ''' <summary>
    ''' The list is replaced wholesale by RefreshTemplateViewModels on every change rather than
    ''' edited in place. Entries are plain TemplateViewModel objects, or ShiftableTemplateViewModel
    ''' wrappers when the repository supports reordering.
    ''' </summary>
    Public Property TemplateViewModels As List(Of ITemplateViewModel)
    Private ReadOnly _activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation
    ''' <summary>
    ''' This flag is set to True by each change made through this view model and is never reset
    ''' here, so IsModified stays True for the life of the instance.
    ''' </summary>
    Private _isModified As Boolean = False
    Private ReadOnly _templateRequirementsHelper As TemplateRequirementsHelper
    Private ReadOnly _templateDetailsFromUserRetriever As TemplateDetailsFromUserRetriever
    Private ReadOnly _templateLibraryRootsHelper As TemplateLibraryRootsHelper
    Private ReadOnly _modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector

    Public ReadOnly Property Name As String
        Get
            Return TemplateRepository.Name
        End Get
    End Property

    Public ReadOnly Property TooltipDetails As String
        Get
            ' Only library repositories have a root path to show, so every other repository kind
            ' yields Nothing.
            Dim libraryRepository = TryCast(TemplateRepository, Repositories.LibraryTemplateRepository)
            If libraryRepository Is Nothing Then
                Return Nothing
            End If
            Return String.Format(Messages.PowerPoint.TemplateManager.LibraryPathFormat, libraryRepository.LibraryRootPath)
        End Get
    End Property

    Public ReadOnly Property IsModified() As Boolean
        Get
            Return _isModified
        End Get
    End Property

    Public ReadOnly Property OptionSystem As IOptionSystem

    Public ReadOnly Property Description As ITemplateLocationDescription

    Public Property TemplateRepository As Repositories.ITemplateRepository
    Public Shared ReadOnly Property CreateFromPresentationPreviewMessage As String
        Get
            Return Messages.AppendPreviewSuffix(Messages.PowerPoint.TemplateManager.CreateFromPresentation)
        End Get
    End Property

    Public ReadOnly Property HasPendingPublications As Boolean
        Get
            ' The value comes from a shared singleton and is not scoped to this repository.
            Return TemplatesAndStylesChangeHandler.Instance.HasPendingTemplatesAndStylesChanges
        End Get
    End Property

    Public ReadOnly Property HasAnyNewOrModifiedTemplate As Boolean
        Get
            ' This is recomputed on every read. RefreshTemplateViewModels raises its change
            ' notification so bindings pick up the new value.
            Return _modifiedTemplateRepositoryDetector.IsModified(TemplateRepository)
        End Get
    End Property

    Private ReadOnly Property CloseWindowAction() As Action

    Public Sub New(
        repository As Repositories.ITemplateRepository,
        menuViewModelFactory As MenuViewModelFactory,
        closeWindowAction As Action,
        activePresentation As Microsoft.Office.Interop.PowerPoint.Presentation,
        description As ITemplateLocationDescription,
        templateRequirementsHelper As TemplateRequirementsHelper,
        templateDetailsFromUserRetriever As TemplateDetailsFromUserRetriever,
        templateLibraryRootsHelper As TemplateLibraryRootsHelper,
        optionSystem As IOptionSystem,
        modifiedTemplateRepositoryDetector As ModifiedTemplateRepositoryDetector)

        _menuViewModelFactory = menuViewModelFactory
        _CloseWindowAction = closeWindowAction
        _Description = description
        _activePresentation = activePresentation
        _templateRequirementsHelper = templateRequirementsHelper
        _templateDetailsFromUserRetriever = templateDetailsFromUserRetriever
        ' TemplateRepository must be assigned before RefreshTemplateViewModels and the AddHandler
        ' below, because both read it.
        TemplateRepository = repository
        _templateLibraryRootsHelper = templateLibraryRootsHelper
        _OptionSystem = optionSystem
        _modifiedTemplateRepositoryDetector = modifiedTemplateRepositoryDetector

        RefreshTemplateViewModels()
        ' The handler is attached after the first build, so the initial refresh does not select
        ' this location or mark it modified.
        AddHandler TemplateRepository.HasNewTemplate, AddressOf OnNewTemplateReceived
    End Sub

    'Publishing
    Public ReadOnly Property OpenPublishWindowCommand As ICommand = New ActionCommand(Sub(parameter) RaiseRequestPublishEvent(), True, "Template Manager show publish window")
    Private Sub RaiseRequestPublishEvent()
        RaiseEvent RequestedPublish()
    End Sub

    ''' <summary>
    ''' Handle changes on published or unpublished templates, do not modify the content and event
    ''' </summary>
    Public Sub OnPublishAttemptOver()
        ' The template list is rebuilt without setting _isModified, because publishing is not an
        ' edit of this location.
        RefreshTemplateViewModels()

        NotifyPropertiesChanged("HasPendingPublications")
    End Sub

    'Templates from and to view models
    Private Sub RefreshTemplateViewModels()
        Dim templates = TemplateRepository.GetAllTemplates.ToList()
        ' The first and last flags are passed so reorder buttons can be disabled at the ends. With
        ' three templates, lastIndex is 2, so index 0 gets isFirst and index 2 gets isLast. A
        ' single template gets both flags. With an empty list, lastIndex is -1 and no view models
        ' are built.
        Dim lastIndex As Integer = templates.Count - 1
        TemplateViewModels = templates.Select(Function(t, index) ToViewModel(t, index = 0, index = lastIndex)).ToList()

        NotifyPropertiesChanged("TemplateViewModels", NameOf(HasAnyNewOrModifiedTemplate))
    End Sub

    Public Event SelectMe(ByVal templateLocationViewModel As TemplateLocationViewModel)

    Private Sub OnNewTemplateReceived()
        MarkModifiedAndRefreshView()
        ' SelectMe is raised after the refresh so any listener that selects this location sees the
        ' list that already includes the new template.
        RaiseEvent SelectMe(Me)
    End Sub

    Private Function ToViewModel(template As Template, isFirst As Boolean, isLast As Boolean) As ITemplateViewModel
        Dim menuViewModel = _menuViewModelFactory.CreateTemplateMenuViewModel(template, TemplateRepository, CloseWindowAction, _templateDetailsFromUserRetriever)
        If menuViewModel IsNot Nothing Then
            ' Each menu view model built during a refresh reports its edits back through the same
            ' modify-and-refresh path.
            AddHandler menuViewModel.ChangesMadeToTemplate, AddressOf MarkModifiedAndRefreshView
        End If

        ' The template is flagged when it is either newly added or modified in the repository.
        Dim isTemplateNew = TemplateRepository.IsTemplateNew(template.ID) OrElse TemplateRepository.HasTemplateBeenModified(template.ID)
        Dim viewModel = New TemplateViewModel(template, menuViewModel, isTemplateNew)

        Dim shiftableTemplateRepository = TryCast(TemplateRepository, Repositories.IWithShiftableItems)
        If shiftableTemplateRepository IsNot Nothing Then
            ' The shift callback moves the item in the repository and then rebuilds the list. The
            ' isFirst and isLast flags are therefore recomputed from the new order instead of
            ' being patched.
            Return New ShiftableTemplateViewModel(viewModel, Sub(templateId, direction) MoveTemplate(shiftableTemplateRepository, templateId, direction), isFirst, isLast)
        End If

        Return viewModel
    End Function

    'Actions
    Private Sub MoveTemplate(shiftableTemplateRepository As Repositories.IWithShiftableItems, id As String, direction As Repositories.ShiftDirection)
        shiftableTemplateRepository.ShiftItemInList(id, direction)
        MarkModifiedAndRefreshView()
    End Sub

    Private Sub MarkModifiedAndRefreshView()
        _isModified = True
        NotifyPropertyChanged("HasPendingPublications")
        RefreshTemplateViewModels()
    End Sub

    'Commands
    Public ReadOnly Property AddFromFolderCommand As ICommand = New ActionCommand(Sub(parameter) DisplayAddFromFolderWindow(), True, "Template Manager add dynamic template from folder")
    Private Sub DisplayAddFromFolderWindow()
        ' The template count limit is checked before any dialog opens; when it is reached, the
        ' shared callback runs and nothing is added.
        If Not _templateRequirementsHelper.CheckTemplatesCountBelowLimit() Then
            TemplateRequirementsHelper.TooManyTemplatesCallback()
            Return
        End If

        Dim folderBrowser As New LocalPathBrowser With {
            .Filters = {("*.json", Messages.PowerPoint.TemplateManager.TemplateConfigurationFile)}
        }

        Dim viewModel = New DynamicTemplateFromFolderViewModel(folderBrowser)
        Dim window As New AddFromFolderWindow(viewModel)

        ' A dialog that is cancelled or closed without confirming leaves the repository untouched.
        If Not window.SaferShowDialogWithOwner(Nothing) Then
            Return
        End If

        ' The user picks the .json configuration file, but the repository receives the folder that
        ' contains it.
        Dim parentPath = Global.LorviLin.Common.Helpers.PathHelper.GetParentPath(viewModel.ConfigurationFilePath)

        TemplateRepository.CreateDynamicTemplateFromFolder(viewModel.Name, viewModel.Description, parentPath)
        ' Unlike the other actions, this path sets the flag and raises a notification without
        ' calling RefreshTemplateViewModels.
        _isModified = True
        NotifyPropertyChanged("TemplateViewModels")
    End Sub

    Public ReadOnly Property CreateFromPresentationDynamicCommand As ICommand = New ActionCommand(Sub(ByVal o As Object) DisplayCreateFromPresentationDynamicWindow(), True, "Template Manager create dynamic template from presentation")
    Private Sub DisplayCreateFromPresentationDynamicWindow()
        Dim requirements = _templateRequirementsHelper.GetTemplateCreationRequirements(CloseWindowAction)
        ' Only the first failing requirement's callback runs, and the action stops there, so the
        ' user sees one failure at a time.
        Dim failingRequirement = requirements.GetFirstFailingRequirement()
        If failingRequirement IsNot Nothing Then
            failingRequirement.FailedCallback()
            Return
        End If

        ' A False result from the repository ends the action before any tracking, and the location
        ' is not marked modified.
        If Not TemplateRepository.CreateDynamicTemplate(_activePresentation) Then
            Return
        End If

        Call StatsTracker.TrackSingleAction(LorviLinActions.PPTDynamicTemplateCreated)
        MarkModifiedAndRefreshView()
    End Sub

    Public ReadOnly Property CreateFromPresentationStaticCommand As ICommand = New ActionCommand(Sub(ByVal o As Object) DisplayCreateFromPresentationStaticWindow(), True, "Template Manager create static template from presentation")
    Private Sub DisplayCreateFromPresentationStaticWindow()
        Dim requirements = _templateRequirementsHelper.GetTemplateCreationRequirements(CloseWindowAction)
        Dim failingRequirement = requirements.GetFirstFailingRequirement()
        If failingRequirement IsNot Nothing Then
            failingRequirement.FailedCallback()
            Return
        End If

        ' The dialog starts with both fields empty; its two entered texts are passed in order to
        ' CreateStaticTemplate.
        Dim vmInput = _templateDetailsFromUserRetriever.GetFromUser(Messages.PowerPoint.TemplateManager.CreateTemplate, Messages.Common2.Create, "", "")
        If vmInput.Canceled Then
            Return
        End If

        ' As with dynamic creation, a failed create skips both tracking and the refresh.
        If Not TemplateRepository.CreateStaticTemplate(_activePresentation, vmInput.Input1.Text, vmInput.Input2.Text) Then
            Return
        End If

        Call StatsTracker.TrackSingleAction(LorviLinActions.PPTStaticTemplateCreated)
        MarkModifiedAndRefreshView()
    End Sub

    Public ReadOnly Property MoveTemplateFromLinkCommand As ICommand = New ActionCommand(Sub(parameter) MoveTemplateFromLink(), False, "Template manager move template to other location (discovery)")

    Private Sub MoveTemplateFromLink()
        Dim viewModel = New MoveTemplateViewModel(Nothing, TemplateRepository, _templateLibraryRootsHelper)
        Dim window = New MoveTemplateWindow(viewModel)
        ' The dialog's return value is ignored; success is read from the view model's
        ' MoveSuccessful flag instead.
        window.SaferShowDialogWithOwner(Nothing)
        If Not viewModel.MoveSuccessful Then
            Return
        End If

        Call StatsTracker.TrackSingleAction(LorviLinActions.MoveTemplateFromLink)
        MarkModifiedAndRefreshView()
    End Sub

    Public Event RequestedPublish()
End Class
End Namespace
