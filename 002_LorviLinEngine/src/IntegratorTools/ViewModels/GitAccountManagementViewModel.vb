' Drives the Git-backed account management screen. The constructor starts a background
' initialization that loads clients, accounts and configuration branches, checks for branch name
' conflicts, reads pending changes and then enables the UI. A switch first settles pending changes
' by saving them, discarding them after confirmation, or refusing. It then switches to or creates
' the target branch off the UI thread, refreshes the client code and account settings, updates
' endpoint settings and shows a toast. CurrentUIState drives IsEnabled, and initialization
' failures reach HandleError as blocking errors. Each search text feeds a filter whose result also
' shows or hides its list.
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Config.AccountSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.IntegratorTools.Controller
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace IntegratorTools.ViewModels
Partial Public Class GitAccountManagementViewModel
    Inherits AccountManagementViewModel

    Private _currentUIState As CustomizationUIState = CustomizationUIState.Initialization
    ''' <summary>
    ''' Starts with an empty branch list so FilteredConfigBranchesModels can be read before
    ''' InitializeAsync replaces the filter.
    ''' </summary>
    Private _configBranchesFilter As ConfigBranchesFilter = New ConfigBranchesFilter(New List(Of BranchViewModel))
    Public Property CurrentUIState As CustomizationUIState
        Get
            Return _currentUIState
        End Get
        Private Set(value As CustomizationUIState)
            _currentUIState = value
            NotifyPropertiesChanged("IsEnabled", "CurrentUIState")
        End Set
    End Property

    Public ReadOnly Property FilteredClientAndAccountModels As List(Of CustomizationViewModel)
        Get
            ' Reading this property has side effects: an empty result hides the account selector
            ' and clears SelectedCustomization, while a non-empty one shows it; the visibility
            ' change is announced before the list is returned.
            Dim filteredList = ClientAndAccountFilter _
                .WithSearchText(SearchText) _
                .FilterClientAndAccountModels()
            If filteredList.Count = 0 Then
                AccountSelectorVisibility = Visibility.Collapsed
                SelectedCustomization = Nothing
            Else
                AccountSelectorVisibility = Visibility.Visible
            End If
            NotifyPropertyChanged("AccountSelectorVisibility")
            Return filteredList
        End Get
    End Property

    Public ReadOnly Property FilteredConfigBranchesModels As List(Of BranchViewModel)
        Get
            Dim filteredList = _configBranchesFilter _
            .WithSearchText(_searchConfigBranchText) _
            .FilterConfigBranches()

            ' Same pattern as the client list: no matching branch hides the branch list and clears
            ' SelectedSourceBranch.
            If filteredList.Count = 0 Then
                ConfigBranchListVisibility = Visibility.Collapsed
                SelectedSourceBranch = Nothing
            Else
                ConfigBranchListVisibility = Visibility.Visible
            End If
            NotifyPropertyChanged("ConfigBranchListVisibility")
            Return filteredList
        End Get
    End Property

    ''' <summary>
    ''' Gets the if ui is enabled.
    ''' </summary>
    ''' <value>
    ''' The is enabled.
    ''' </value>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return CurrentUIState = CustomizationUIState.CanInteract OrElse CurrentUIState = CustomizationUIState.NonBlockingError
        End Get
    End Property

    Dim _searchText As String
    Public Property SearchText As String
        Get
            ' Null is exposed as an empty string, so the filter receives text even before anything
            ' is typed.
            Return If(_searchText, String.Empty)
        End Get
        Set(ByVal value As String)
            _searchText = value
            ' Raising FilteredClientAndAccountModels makes bindings read the getter again, which
            ' reruns the filter with the new text.
            NotifyPropertiesChanged(NameOf(SearchText), NameOf(FilteredClientAndAccountModels))
        End Set
    End Property

    Public ReadOnly Property ClearSearchText As ICommand
        Get
            ' A new command is built on each read; it clears both search boxes, which in turn
            ' refreshes both filtered lists.
            Return New ActionCommand(Sub()
                                         SearchText = String.Empty
                                         SearchConfigBranchText = String.Empty
                                     End Sub, True, "Account Management clear search text")
        End Get
    End Property

    Dim _searchConfigBranchText As String
    Public Property SearchConfigBranchText As String
        Get
            Return _searchConfigBranchText
        End Get
        Set(ByVal value As String)
            _searchConfigBranchText = value
            NotifyPropertiesChanged(NameOf(SearchConfigBranchText), NameOf(FilteredConfigBranchesModels))
        End Set
    End Property

    Public ReadOnly Property ClearSearchConfigBranchText As ICommand
        Get
            Return New ActionCommand(Sub() SearchConfigBranchText = String.Empty, True, "Account Management clear search config branch text")
        End Get
    End Property


    Private ReadOnly Property RepositoryPath As String

    Public Sub New(ByVal repositoryPath As String)
        Me.RepositoryPath = repositoryPath
        ' The constructor does not wait: initialization continues in the background, and any
        ' failure becomes a blocking error through HandleError.
        InitializeAsync().FireAndForget(Sub(ex) HandleError(ex, True))
    End Sub

    ''' <summary>
    ''' Manages actions when the "change customization" button is pressed.
    ''' Needs to do different things, according to whether there are changes
    ''' to commit and whether the user wants to commit these changes.
    ''' </summary>
    ''' <returns>Whether the operation is still eligible (i.e. we can switch customization)</returns>
    Private Function SaveOrDiscardPendingChanges() As Boolean
        ' First case is, nothing to save. We can switch to the desired customization right away
        If HasChanges Then
            ' Saving commits the changes with CommitMessage; the switch then proceeds.
            If SaveChanges = SaveDiscardChoice.Save Then
                CustomizationService.SaveCustomization(RepositoryPath, CommitMessage)
                Return True
            ElseIf SaveChanges = SaveDiscardChoice.Discard Then
                ' Discarding needs an explicit Yes; answering No cancels the switch and leaves the
                ' repository untouched.
                If UserDialog.ShowMsgBox(Language.Messages.Instance.Customization.ConfirmDiscardChanges,
                MsgBoxStyle.Question Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.MsgBoxSetForeground,
                Language.Messages.Instance.Common.TitleWarning) = MsgBoxResult.Yes Then
                    GitHelper.Discard(RepositoryPath)
                    Return True
                Else
                    Return False
                End If
            Else
                ' Only NoChoice shows an error box; any other unmatched value cancels the switch
                ' without a message.
                If SaveChanges = SaveDiscardChoice.NoChoice Then
                    UserDialog.ShowMsgBox(Language.Messages.Instance.Customization.ErrorNoActionSelected,
                    MsgBoxStyle.Exclamation,
                    Language.Messages.Instance.Common.TitleError)
                End If
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Update endpoint settings.
    ''' </summary>
    ''' <param name="clientCode">The client code.</param>
    Private Sub UpdateEndpointSettings(ByVal clientCode As String)
        ' Usage statistics and license server checks are turned off when IsPyramid holds for the
        ' client code and turned on otherwise; the ribbon endpoint controls are then invalidated
        ' so they pick up the new settings.
        Dim isPyramid As Boolean = AccountManagementController.IsPyramid(clientCode)
        EffectiveSettings.EffectiveSettings.Instance.DeactivateUsageStats = Not isPyramid
        UserSettings.Instance.DoNotCheckLicenseServer = Not isPyramid

        LorviLinRibbon.InvalidateEndpointsControls()
    End Sub

    Private Sub SwitchAccount(ByVal isBlank As Boolean)
        ' For a blank switch, the selection is replaced by the blank-branch entry so the shared
        ' logic below targets it.
        If isBlank Then SelectedCustomization = New CustomizationViewModel(AccountManagementController.BlankBranchAccountInfo, "Blank", True)
        If SelectedCustomization.HasBranch Then
            ' An existing branch is found by the (client, account) key in the controller's
            ' dictionary.
            Dim targetBranch = GitAccountManagementController.ConfigBranchesDictionary(SelectedCustomization.Key)
            GitAccountManagementController.LogInfo($"Switching to {targetBranch}")
            CustomizationService.SwitchCustomization(RepositoryPath, targetBranch)
        Else
            GitAccountManagementController.LogInfo($"Creating and switching to {SelectedCustomization.Infos.DefaultBranchName}")
            ' Creating a new customization needs SelectedSourceBranch as its base; the filter
            ' clears it when no branch matches.
            CustomizationService.CreateNewCustomization(RepositoryPath, SelectedCustomization.Infos, SelectedSourceBranch.BranchName)
        End If
        ' After a blank switch, the selection is set to the PyramidClientInfo entry.
        If isBlank Then SelectedCustomization = New CustomizationViewModel(AccountManagementController.PyramidClientInfo, "Blank", True)
    End Sub

    Public Sub HandleError(ByVal exception As Exception, ByVal isBlocking As Boolean)
        If TypeOf exception Is RepositoryManagerException Then
            ErrorMessageViewModel.UpdateMessage($"{Language.Messages.Instance.Customization.GitErrorTitle}{Environment.NewLine}{exception.Message}",
                                          MessageType.Failure, Nothing)
        Else
            ErrorMessageViewModel.UpdateMessage(exception.Message,
                                          MessageType.Failure, Nothing)
        End If
        CurrentUIState = If(isBlocking, CustomizationUIState.BlockingError, CustomizationUIState.NonBlockingError)
    End Sub

    Private Async Function InitializeAsync() As Task
        ' The controller is built first; the branch filter, conflict check and pending-change read
        ' follow in sequence.
        Await GitAccountManagementController.BuildAsync(RepositoryPath, ClientAndAccountFilter)
        GitAccountManagementController.LogInfo("Getting clients and accounts from server")
        _configBranchesFilter = GitAccountManagementController.InitializeConfigBranchesFilter(_configBranchesFilter, RepositoryPath)
        GitAccountManagementController.LogInfo("Searching for branch name conflicts")
        GitAccountManagementController.FindBranchConflicts(ErrorMessageViewModel)
        GitAccountManagementController.LogInfo("Getting pending changes")
        FileChanges = New FileChangesViewModel(GitHelper.GetPendingChanges(RepositoryPath))
        ' The save/discard choice is reset and the UI enabled only after every earlier step
        ' succeeds; NotifyAllPropertiesChanged then refreshes all bindings, including both
        ' filtered lists.
        SaveChanges = SaveDiscardChoice.NoChoice
        CurrentUIState = CustomizationUIState.CanInteract
        NotifyAllPropertiesChanged()
    End Function

    Public Async Function SwitchAccountAsync(ByVal isBlank As Boolean) As Task(Of Boolean)
        ' The UI stays disabled while pending changes are settled; a refused or cancelled choice
        ' re-enables it and returns False.
        CurrentUIState = CustomizationUIState.WaitingForGitResult
        ' This runs on the calling thread because it may show message boxes, unlike the Git switch
        ' below.
        If Not SaveOrDiscardPendingChanges() Then
            CurrentUIState = CustomizationUIState.CanInteract
            Return False
        End If
        ' The branch switch runs on a thread-pool thread, and its exceptions propagate unwrapped
        ' to the caller.
        Await Task.Run(Sub() SwitchAccount(isBlank))
        Dim clientCode As String
        Try
            ' Failures after the branch switch are logged, then wrapped in ErrorMessageException
            ' with a message saying the switch itself succeeded.
            clientCode = Await UpdateClientCodeAsync()
        Catch ex As Exception
            Log.Error("", ex)
            Throw New ErrorMessageException(Messages.Instance.Customization.SwitchSuccesfulButFailToUpdateClientCode, ex)
        End Try
        Try
            Await UpdateAccountSettingsAsync()
        Catch ex As Exception
            Log.Error("", ex)
            Throw New ErrorMessageException(Messages.Instance.Customization.SwitchSuccesfulButFailToUpdateAccountSettings, ex)
        End Try
        ' This uses the refreshed client code; the toast appears and the UI is re-enabled only
        ' when every step has succeeded.
        UpdateEndpointSettings(clientCode)
        Dim toaster = NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)
        Dim toasterInfo = New ToasterViewModel(Messages.Instance.Customization.SwitchSuccessful, "")
        toaster.Display(toasterInfo, Nothing)
        CurrentUIState = CustomizationUIState.CanInteract

        Return True
    End Function

End Class
End Namespace
