' View model for picking a cloud customization account and switching to it. The constructor stores
' the repository path and starts InitializeAsync without waiting for it. InitializeAsync builds
' the account filter, loads pending Git changes and then sets the state to Idle. CurrentUIState
' drives IsEnabled and NothingFound. Editing SearchText refreshes FilteredClientAndAccountModels.
' SwitchAccountAsync discards local changes and downloads the selected account. It then updates
' the client code, the account settings and the endpoint flags, and shows a toaster.
Imports System.Windows
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.IntegratorTools.Controller
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Engine.PowerPoint.Customization
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports System.Windows.Input
Imports LorviLin.Common.Extensions

Namespace IntegratorTools.ViewModels
Partial Public Class CloudAccountManagementViewModel
    Inherits AccountManagementViewModel

    Private ReadOnly Property RepositoryPath As String

    Private _currentUIState As CloudCustomizationUIState = CloudCustomizationUIState.Idle
    Private _searchBoxEnabled As Boolean = True

    Public Property SearchBoxEnabled As Boolean
        Get
            Return _searchBoxEnabled
        End Get
        Set(ByVal value As Boolean)
            _searchBoxEnabled = value
            ' CurrentUIState is raised too, so bindings that depend on both the search box and the
            ' state are re-evaluated.
            NotifyPropertiesChanged(NameOf(SearchBoxEnabled), NameOf(CurrentUIState))
        End Set
    End Property

    Public ReadOnly Property NothingFound() As Boolean
        Get
            Return _currentUIState = CloudCustomizationUIState.DoesNotExist
        End Get
    End Property

    Public Property CurrentUIState As CloudCustomizationUIState
        Get
            Return _currentUIState
        End Get
        Set(value As CloudCustomizationUIState)
            _currentUIState = value
            NotifyPropertiesChanged(NameOf(IsEnabled), NameOf(NothingFound), NameOf(CurrentUIState))
        End Set
    End Property

    Public Property ClientAndAccountSelected As (Client As String, AccountId As Integer) = Nothing

    Public ReadOnly Property FilteredClientAndAccountModels As List(Of CustomizationViewModel)
        Get
            ' The getter has side effects. Each time it is evaluated it sets the selector's
            ' visibility, and an empty result also clears SelectedCustomization.
            Dim customizations As List(Of CustomizationViewModel) = ClientAndAccountFilter.WithSearchText(SearchText).FilterClientAndAccountModels()
            If customizations.Count = 0 Then
                AccountSelectorVisibility = Visibility.Collapsed
                SelectedCustomization = Nothing
            Else
                AccountSelectorVisibility = Visibility.Visible
            End If

            NotifyPropertyChanged(NameOf(AccountSelectorVisibility))

            Return customizations
        End Get
    End Property

    Public ReadOnly Property IsEnabled As Boolean
        Get
            ' The first clause reduces to "state is Idle or Exists", so the control is enabled in
            ' Idle, Exists and DoesNotExist. It is disabled in CheckingAvailability, HasError and
            ' BlockingError.
            Return Not (CurrentUIState <> CloudCustomizationUIState.Idle AndAlso CurrentUIState <> CloudCustomizationUIState.Exists) OrElse CurrentUIState = CloudCustomizationUIState.DoesNotExist
        End Get
    End Property

    Private _searchText As String

    Public Property SearchText As String
        Get
            ' A Nothing value is returned as an empty string, so the filter never receives
            ' Nothing.
            Return If(_searchText, String.Empty)
        End Get
        Set(value As String)
            _searchText = value

            NotifyPropertiesChanged(NameOf(SearchText), NameOf(FilteredClientAndAccountModels))
        End Set
    End Property

    Public ReadOnly Property ClearSearchText As ICommand
        Get
            ' A new command is created on each read, and running it goes through the SearchText
            ' setter, so the filtered list is refreshed.
            Return New ActionCommand(Sub() SearchText = String.Empty, "Account Management clear search text")
        End Get
    End Property

    Public Sub New(ByVal repositoryPath As String)
        _RepositoryPath = repositoryPath

        ' Initialization runs in the background. Any exception it raises is shown through
        ' HandleError as blocking, which sets the state to BlockingError.
        TaskExtensions2.FireAndForget(InitializeAsync(),
                                     Sub(ex) HandleError(ex, True))
    End Sub

    Private Sub UpdateEndpointSettings(ByVal clientCode As String)
        ' For a client that is not Pyramid, usage statistics are deactivated and the license
        ' server check is skipped. A Pyramid client turns both back on.
        Dim isPyramid As Boolean = AccountManagementController.IsPyramid(clientCode)

        EffectiveSettings.Instance.DeactivateUsageStats = Not isPyramid
        UserSettings.Instance.DoNotCheckLicenseServer = Not isPyramid

        ' The ribbon's endpoint controls are refreshed so they reflect the two flags that were
        ' just changed.
        LorviLinRibbon.InvalidateEndpointsControls()
    End Sub

    Public Sub HandleError(ByVal exception As Exception, ByVal isBlocking As Boolean)
        If TypeOf exception Is RepositoryManagerException Then
            ErrorMessageViewModel.UpdateMessage($"{Messages.Instance.Customization.GitErrorTitle}{Environment.NewLine}{exception.Message}", MessageType.Failure, Nothing)
        Else
            ErrorMessageViewModel.UpdateMessage(exception.Message, MessageType.Failure, Nothing)
        End If
        ' A blocking failure moves to BlockingError and a non-blocking one to HasError. Both
        ' states leave IsEnabled false.
        CurrentUIState = If(isBlocking, CloudCustomizationUIState.BlockingError, CloudCustomizationUIState.HasError)
    End Sub

    Private Async Function InitializeAsync() As Task
        Await CloudAccountManagementController.BuildAsync(ClientAndAccountFilter)

        CloudAccountManagementController.LogInfo("Searching for branch name conflicts")
        CloudAccountManagementController.LogInfo("Getting pending changes")
        FileChanges = New FileChangesViewModel(GitHelper.GetPendingChanges(RepositoryPath))
        ' The save/discard choice is reset for the freshly loaded set of changes.
        SaveChanges = SaveDiscardChoice.NoChoice

        CurrentUIState = CloudCustomizationUIState.Idle

        ' Every property is announced, because the filter and file changes replaced here feed many
        ' bindings.
        NotifyAllPropertiesChanged()
    End Function

    Public Async Function SwitchAccountAsync(ByVal dispatcher As System.Windows.Threading.Dispatcher) As Task(Of Boolean)
        Dim clientCode As String

        CurrentUIState = CloudCustomizationUIState.CheckingAvailability

        ' Uncommitted changes in the repository are discarded before the selected account is
        ' downloaded into it.
        GitHelper.Discard(RepositoryPath)
        ' The download runs on the given dispatcher and is awaited before the client code is read.
        Await dispatcher.InvokeAsync(Sub() CustomizationCloud.UIDownload(ClientAndAccountSelected.Client, ClientAndAccountSelected.AccountId))

        ' Failures past this point come after the download has already happened. They are rethrown
        ' as ErrorMessageException, and the state stays at CheckingAvailability.
        Try
            clientCode = Await UpdateClientCodeAsync()
        Catch ex As Exception
            Log.[Error]("", ex)
            Throw New ErrorMessageException(Messages.Instance.Customization.SwitchSuccesfulButFailToUpdateClientCode, ex)
        End Try

        Try
            Await UpdateAccountSettingsAsync()
        Catch ex As Exception
            Log.[Error]("", ex)
            Throw New ErrorMessageException(Messages.Instance.Customization.SwitchSuccesfulButFailToUpdateAccountSettings, ex)
        End Try

        UpdateEndpointSettings(clientCode)

        Dim toasterDisplayer As IToasterDisplayer = NinjectKernel.Get(Of IToasterDisplayer)()
        Dim toasterViewModel As New ToasterViewModel(Messages.Instance.Customization.SwitchSuccessful, "")
        toasterDisplayer.Display(toasterViewModel, Nothing)

        CurrentUIState = CloudCustomizationUIState.Idle

        ' True is returned only on this path, and every failure is thrown instead.
        Return True
    End Function
End Class
End Namespace
