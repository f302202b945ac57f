Imports System.Text
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.IntegratorTools.Service
Imports LorviLin.Engine.IntegratorTools.Service.BranchSearchService
Imports LorviLin.Engine.IntegratorTools.ViewModels
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.Tools.Folder
Imports LorviLin.Common.DateTimeTools
Imports System.IO
Imports LorviLin.Engine.IntegratorTools.Helper
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.IntegratorTools.Service.GitSourceTreeService
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Common.Tools

Namespace IntegratorTools.Controller
    ''' <summary>
    ''' The controller to manage git operations on branches
    ''' </summary>
    Public Class GitAccountManagementController

        ''' <summary>
        ''' Keyed by (ClientId, AccountId). A client-level branch uses 0 as the account id, so the
        ''' client and account lookups below share this one dictionary. BuildAsync replaces the
        ''' whole dictionary on every call.
        ''' </summary>
        Public Shared ConfigBranchesDictionary As Dictionary(Of (Integer, Integer), String)
        ''' <summary>
        ''' Starts empty, so calling FindBranchConflicts before any BuildAsync shows nothing.
        ''' BuildAsync swaps in a fresh list on each run.
        ''' </summary>
        Private Shared _branchConflicts As New List(Of BranchConflict)

        Friend Shared Sub LogInfo(ByVal message As String)
            Log.Info($"[Integrator Tools] [Git Customization] {message}")
        End Sub

        ''' <summary>
        ''' Re-Initialize the config branch filter
        ''' </summary>
        ''' <param name="configBranchedFilter">The config Branches Filter</param>
        ''' <param name="repositoryPath">The current repository path</param>
        ''' <returns>The refreshed config branch filter including new branch names</returns>
        Public Shared Function InitializeConfigBranchesFilter(ByVal configBranchedFilter As ConfigBranchesFilter, ByVal repositoryPath As String) As ConfigBranchesFilter
            ' Branch names are read again from the repository, independent of
            ' ConfigBranchesDictionary and of the conflict filtering in BuildAsync.
            Dim configBranchNames = CustomizationService.GetCustomizationBranches(repositoryPath)
            Dim configBranchNameModels = CustomizationService.GetBranchDisplayNames(configBranchNames)
            Return configBranchedFilter.WithConfigBranches(configBranchNameModels)
        End Function

        ''' <summary>
        ''' Build Account Customization Models from accounts from server and branches filtred in repository
        ''' Each client is followed by all of its accounts, clients being ordered by name
        ''' </summary>
        ''' <param name="clientAndAccountsFromServer">List of accounts from server</param>
        ''' <param name="branchesDictionary">List of branches filtered in repository</param>
        ''' <param name="currentBranchName">Name of the current branch</param>
        ''' <returns>List of accounts to display in customization dialog</returns>
        Private Shared Function BuildAccountCustomizationModels(ByVal clientAndAccountsFromServer As List(Of AccountWithBasicInfo), ByVal branchesDictionary As Dictionary(Of (Integer, Integer), String), ByVal currentBranchName As String) As List(Of CustomizationViewModel)
            Dim accountCustomizations As New List(Of CustomizationViewModel)

            ' Grouping uses both ClientId and ClientName, so one id seen with two names gives two
            ' client rows. Accounts keep their server order within a group.
            Dim accountGroupedBy = From client In clientAndAccountsFromServer
                                   Group By ClientId = client.ClientId, ClientName = client.ClientName Into accountsOfClient = Group
                                   Order By ClientName

            For Each clientGroup In accountGroupedBy
                Dim client As New ClientWithBasicInfo(clientGroup.ClientId, clientGroup.ClientName)
                ' The client row is added before its accounts. For example, client B with accounts
                ' 1 and 2 and client A with account 3 give A, 3, B, 1, 2.
                accountCustomizations.Add(BuildClientCustomizationViewModel(client, branchesDictionary, currentBranchName))
                accountCustomizations.AddRange(clientGroup.accountsOfClient.Select(Function(acc) BuildAccountCustomizationViewModel(acc, branchesDictionary, currentBranchName)))
            Next

            Return accountCustomizations
        End Function

        ''' <summary>
        ''' Get CustomizationViewModel based on client informations
        ''' </summary>
        ''' <param name="client">the client</param>
        ''' <param name="branchesDictionary">the dictionary containing the valid customization branches</param>
        ''' <param name="currentBranchName">the current branch name</param>
        ''' <returns>The CustomizationViewModel corresponding to the client</returns>
        Private Shared Function BuildClientCustomizationViewModel(ByVal client As ClientWithBasicInfo, ByVal branchesDictionary As Dictionary(Of (Integer, Integer), String), currentBranchName As String) As CustomizationViewModel
            ' Account id 0 is the key for a branch that belongs to the whole client.
            Return New CustomizationViewModel(client, currentBranchName,
            branchesDictionary.ContainsKey((client.ClientId, 0)))
        End Function

        ''' <summary>
        ''' Get CustomizationViewModel based on account informations
        ''' </summary>
        ''' <param name="account">the account</param>
        ''' <param name="branchesDictionary">the dictionary containing the valid customization branches</param>
        ''' <param name="currentBranchName">the current branch name</param>
        ''' <returns>The CustomizationViewModel corresponding to the account</returns>
        Private Shared Function BuildAccountCustomizationViewModel(ByVal account As AccountWithBasicInfo, ByVal branchesDictionary As Dictionary(Of (Integer, Integer), String), currentBranchName As String) As CustomizationViewModel
            Return New CustomizationViewModel(account, currentBranchName,
            branchesDictionary.ContainsKey((account.ClientId, account.AccountId)))
        End Function

        ''' <summary>
        ''' Adds conflicts branch name warning message to <paramref name="errorMessageViewModel"/>
        ''' </summary>
        ''' <param name="errorMessageViewModel">The errorMessageController which can display messages</param>
        Public Shared Sub FindBranchConflicts(errorMessageViewModel As MessageAreaViewModel)
            ' When there are no conflicts, the message area is left unchanged rather than cleared.
            If _branchConflicts.Any Then
                errorMessageViewModel.UpdateMessage(GetBranchNameConflictsMessage(_branchConflicts), MessageType.Warning, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Get the Branch name conflict Message
        ''' </summary>
        ''' <param name="branchConflicts">The list of branch names conflicts</param>
        ''' <returns>The conflict branch name Message</returns>
        Private Shared Function GetBranchNameConflictsMessage(branchConflicts As List(Of BranchConflict)) As String
            ' Warnings are joined with no separator here. Any spacing between them must come from
            ' GetWarningMessage.
            Dim message As New StringBuilder
            For Each branchConflict In branchConflicts
                message.Append(branchConflict.GetWarningMessage())
            Next
            Return message.ToString
        End Function

        ''' <summary>
        ''' Build the customization models of the filter from the accounts on the server and the branches of the repository
        ''' </summary>
        ''' <param name="repositoryPath">The current repository path</param>
        ''' <param name="filter">The filter receiving the models</param>
        Public Shared Async Function BuildAsync(repositoryPath As String, filter As ClientAndAccountFilter) As Task
            ' The server is queried before any shared state is touched. If GetAccounts throws, the
            ' previous dictionary and conflicts stay as they were.
            Dim clientAndAccountsFromServer As List(Of AccountWithBasicInfo) = Await AccountManagementController.GetAccounts()
            Dim currentBranchName As String = GitHelper.GetCurrentBranchName(repositoryPath)
            LogInfo($"Current Branch Name: {currentBranchName}")
            LogInfo("Searching for branch name conflicts")
            ' This reset must come before the filter call below, which receives this list. Without
            ' it, conflicts from an earlier build would still be reported by FindBranchConflicts.
            _branchConflicts = New List(Of BranchConflict)
            Dim configBranchNames As List(Of String) = CustomizationService.GetCustomizationBranches(repositoryPath)
            ConfigBranchesDictionary = CustomizationService.FilterClientAndAccountCustomizationBranches(configBranchNames, _branchConflicts)
            ' Models is replaced as a whole, not merged with the previous list.
            filter.Models = BuildAccountCustomizationModels(clientAndAccountsFromServer, ConfigBranchesDictionary, currentBranchName)
        End Function
    End Class
End Namespace
