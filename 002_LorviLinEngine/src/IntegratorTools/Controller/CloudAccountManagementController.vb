' Turns the flat account list from AccountManagementController.GetAccounts into an ordered list of
' customization view models, and checks whether a cloud customization exists for an account.
' BuildAsync fetches the accounts, groups them by client, sorts the groups by client name and
' stores the result in the filter's Models. Each client's row is placed directly before that
' client's account rows. Client rows get False and account rows get True as the last constructor
' argument.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.IntegratorTools.ViewModels
Imports LorviLin.Engine.PowerPoint.Customization

Namespace IntegratorTools.Controller
Public Class CloudAccountManagementController

    Friend Shared Sub LogInfo(message As String)
        Log.Info($"[Integrator Tools] [Cloud Customization] {message}")
    End Sub

    Private Shared Function BuildAccountCustomizationModels(clientAndAccountsFromServer As List(Of AccountWithBasicInfo),
                                                            currentBranchName As String) As List(Of CustomizationViewModel)

        Dim models As New List(Of CustomizationViewModel)
        ' The grouping key is the pair of client id and name, so one id seen with two different
        ' names yields two client rows. For example, accounts for (1,"B"), (2,"A") and (1,"B")
        ' give the order A, A's account, B, B's two accounts.
        Dim clients = clientAndAccountsFromServer _
            .Select(Function(client) client) _
            .GroupBy(Function(client) New With {
                         Key client.ClientId,
                         Key client.ClientName},
                     Function(keys, accounts) New With {
                         .ClientId = keys.ClientId,
                         .ClientName = keys.ClientName,
                         Key .accountsOfClient = accounts}) _
            .OrderBy(Function(client) client.ClientName)

        For Each client In clients
            Dim newClient As New ClientWithBasicInfo(client.ClientId, client.ClientName)
            models.Add(BuildClientCustomizationViewModel(newClient, currentBranchName))
            models.AddRange(
                client.accountsOfClient _
                            .Select(Function(acc) BuildAccountCustomizationViewModel(acc, currentBranchName)))

        Next
        Return models

    End Function

    Private Shared Function BuildClientCustomizationViewModel(client As ClientWithBasicInfo,
                                                      currentBranchName As String) As CustomizationViewModel
        Return New CustomizationViewModel(client, currentBranchName, False)

    End Function


    Private Shared Function BuildAccountCustomizationViewModel(account As AccountWithBasicInfo,
                                                       currentBranchName As String) As CustomizationViewModel
        Return New CustomizationViewModel(account, currentBranchName, True)

    End Function

    Public Shared Async Function BuildAsync(filter As ClientAndAccountFilter) As Task
        Dim clientAndAccountsFromServer As List(Of AccountWithBasicInfo) = Await AccountManagementController.GetAccounts()

        LogInfo($"Searching for branch name conflicts")
        ' Nothing is passed as the branch name, so every model is built without a current branch.
        filter.Models = BuildAccountCustomizationModels(clientAndAccountsFromServer, Nothing)

    End Function

    Public Shared Async Function CheckCustoAvailability(clientId As String, accountId As Integer) As Task(Of Boolean)
        Dim accountDetails = Await CustomizationCloud.GetAccessUri(accountId, clientId)
        ' Returns True whenever GetAccessUri gives any non-Nothing result; the details themselves
        ' are discarded.
        Return Not accountDetails Is Nothing
    End Function

End Class
End Namespace
