' Base view model for switching a repository between customizations, holding the selected
' customization, the selected source branch, pending file changes and the user's save-or-discard
' choice. CanSwitchToBlank, CanSwitchToBranch, IsSwitchToBlankTheDefaultAction and
' IsCustomizationSelected are computed from these fields on each read. The setters of
' SelectedCustomization, SelectedSourceBranch and SaveChanges therefore raise notifications for
' those derived properties. Derived classes read the selections through protected getters. They
' use the two async helpers, which fetch an authentication token and then load the client code or
' the server settings for the selected customization into CustomizationService.
Imports System.Windows
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.IntegratorTools.Controller
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.UI.WPF

Namespace IntegratorTools.ViewModels
    Public MustInherit Class AccountManagementViewModel
        Inherits NotifyPropertyChangedBase

        Public Property AccountSelectorVisibility As Visibility = Visibility.Collapsed
        Public Property ConfigBranchListVisibility As Visibility = Visibility.Collapsed
        ''' <summary>
        ''' The filter starts with an empty list of customizations.
        ''' </summary>
        Protected ReadOnly ClientAndAccountFilter As New ClientAndAccountFilter(New List(Of CustomizationViewModel))
        Public Property BranchSelectorVisibility As Visibility = Visibility.Collapsed
        Public Property ErrorMessageViewModel As New MessageAreaViewModel
        Public Property FileChanges As FileChangesViewModel
        Public ReadOnly Property HasChanges() As Boolean
            Get
                ' Reports no changes while FileChanges is still unset.
                Return FileChanges IsNot Nothing AndAlso FileChanges.Changes.Any
            End Get
        End Property
        Private _saveChanges As SaveDiscardChoice
        Public Property SaveChanges As SaveDiscardChoice
            Get
                Return _saveChanges
            End Get
            Set(value As SaveDiscardChoice)
                _saveChanges = value
                ' Every property that depends on the choice is re-announced so that bound buttons
                ' update together.
                NotifyPropertiesChanged("SaveChanges", "AreChangesResolved", "CanSwitchToBlank", "CanSwitchToBranch", "IsSwitchToBlankTheDefaultAction")
            End Set
        End Property
        Private ReadOnly Property AreChangesResolved As Boolean
            Get
                ' With no pending changes any choice counts as resolved. With changes, a switch needs
                ' a choice to save or discard them.
                Return Not HasChanges OrElse _saveChanges <> SaveDiscardChoice.NoChoice
            End Get
        End Property
        Public Property CommitMessage As String

        Private _selectedCustomization As CustomizationViewModel
        Public Property SelectedCustomization As CustomizationViewModel
            Protected Get
                Return _selectedCustomization
            End Get
            Set(value As CustomizationViewModel)
                _selectedCustomization = value

                ' The branch selector appears only when the chosen customization has no branch
                ' yet; clearing the selection hides it. Each new selection also hides the account
                ' selector.
                BranchSelectorVisibility = If(value IsNot Nothing AndAlso Not value.HasBranch, Visibility.Visible, Visibility.Collapsed)
                AccountSelectorVisibility = Visibility.Collapsed

                NotifyPropertiesChanged("BranchSelectorVisibility", "SelectedCustomization", "CanSwitchToBlank", "CanSwitchToBranch", "AccountSelectorVisibility", "HasChanges", "IsSwitchToBlankTheDefaultAction", "IsCustomizationSelected")
            End Set
        End Property


        Public ReadOnly Property CopyCustomizationBranchNameToClipboard As Input.ICommand
            Get
                ' A new command is built on each read. It looks up the branch name when it runs,
                ' so it uses the Key of the selection current at that moment.
                Return New ActionCommand(
                Sub()
                    Dim editBranch = GitAccountManagementController.ConfigBranchesDictionary(SelectedCustomization.Key)
                    My.Computer.Clipboard.SetText(editBranch)
                End Sub, True, "Copy customization branch name to clipboard")
            End Get
        End Property

        Public ReadOnly Property IsCustomizationSelected() As Boolean
            Get
                ' Example: a customization whose HasBranch is False counts as selected only after
                ' a source branch is chosen.
                Return _selectedCustomization IsNot Nothing AndAlso (_selectedCustomization.HasBranch OrElse _selectedSourceBranch IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Example: with pending changes and SaveChanges at NoChoice, this is False. Once save or
        ''' discard is picked, it is True.
        ''' </summary>
        Public ReadOnly Property CanSwitchToBlank() As Boolean
            Get
                Return AreChangesResolved
            End Get
        End Property

        Public ReadOnly Property CanSwitchToBranch() As Boolean
            Get
                ' Both pending changes and the selection must be settled; for example, a resolved
                ' choice with a customization that has a branch gives True.
                Return AreChangesResolved AndAlso IsCustomizationSelected
            End Get
        End Property

        Public ReadOnly Property IsSwitchToBlankTheDefaultAction() As Boolean
            Get
                ' Blank is the default only while no customization is selected, regardless of the
                ' source branch.
                Return AreChangesResolved AndAlso _selectedCustomization Is Nothing
            End Get
        End Property

        Private _selectedSourceBranch As BranchViewModel
        Public Property SelectedSourceBranch As BranchViewModel
            Protected Get
                Return _selectedSourceBranch
            End Get
            Set(value As BranchViewModel)
                _selectedSourceBranch = value
                ' Picking a source branch hides the config branch list.
                ConfigBranchListVisibility = Visibility.Collapsed
                NotifyPropertiesChanged("SelectedSourceBranch", "CanSwitchToBranch", "ConfigBranchListVisibility")
            End Set
        End Property

        ''' <summary>
        ''' Requires SelectedCustomization to be set. It fetches a token, looks up the client code
        ''' by the customization's ClientId, stores it in CustomizationService and returns it.
        ''' </summary>
        Protected Async Function UpdateClientCodeAsync() As Task(Of String)
            Dim LorviLinApiKey = Await New Service.AuthenticationService().GetAuthenticationTokenAsync("https://integrator.example/integrator-tools")
            Dim clientCode = Await Service.AccountAndClientService.GetClientCodeAsync(LorviLinApiKey, SelectedCustomization.Infos.ClientId)
            Service.CustomizationService.UpdateClientCode(clientCode)
            Return clientCode
        End Function

        Protected Async Function UpdateAccountSettingsAsync() As Task
            Dim LorviLinApiKey = Await New Service.AuthenticationService().GetAuthenticationTokenAsync("https://integrator.example/integrator-tools")
            ' The two parts of the selected customization's Key are passed as separate arguments
            ' to fetch its server settings.
            Dim serverSettings = Await Service.AccountAndClientService.GetServerSettingsAsync(LorviLinApiKey, SelectedCustomization.Key.Item1, SelectedCustomization.Key.Item2)
            Service.CustomizationService.UpdateSettings(serverSettings)
        End Function
    End Class
End Namespace
