' Describes one selectable customization, either a client or an account, for the account-switching
' list. Each constructor records whether a branch exists and builds the display label, appending a
' create-branch suffix when no branch exists yet. It also flags whether the current branch equals
' the entity's default branch name and sets a composite key.
Imports LorviLin.Common.Language
Namespace IntegratorTools.ViewModels
Public Class CustomizationViewModel

    Public Sub New(ByVal client As ClientWithBasicInfo, ByVal currentBranchName As String, ByVal branchExists As Boolean)
        Infos = client
        IsAccount = False

        HasBranch = branchExists
        Label = $"{Infos.ClientName} {Messages.Instance.Customization.CommonBranchSuffix} {GetCustomizationLabelSuffix(branchExists)}"
        IsCurrentBranch = currentBranchName = client.DefaultBranchName

        ' Client entries use 0 as the account part, so client 5 gets the key (5, 0) and its
        ' account 12 gets (5, 12).
        Key = (client.ClientId, 0)
    End Sub

    Public Sub New(ByVal account As AccountWithBasicInfo, ByVal currentBranchName As String, ByVal branchExists As Boolean)
        Infos = account
        IsAccount = True
        HasBranch = branchExists
        Label = $"{account.AccountName} {GetCustomizationLabelSuffix(branchExists)}"
        IsCurrentBranch = currentBranchName = account.DefaultBranchName

        Key = (account.ClientId, account.AccountId)
    End Sub

    Private Shared Function GetCustomizationLabelSuffix(ByVal branchExists As Boolean) As String
        Return If(branchExists, "", Messages.Instance.Customization.CreateBranchSuffix)
    End Function

    Public ReadOnly Property Key As (Integer, Integer)
    Public ReadOnly Property Label As String
    Public ReadOnly Property Infos As IBasicClientInfo
    Public ReadOnly Property HasBranch As Boolean
    Public ReadOnly Property IsCurrentBranch As Boolean

    Public ReadOnly Property IsAccount As Boolean

End Class
End Namespace
