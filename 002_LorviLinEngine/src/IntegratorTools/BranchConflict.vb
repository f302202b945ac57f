' Collects the branch names that conflict for one client/account pair and turns them into a
' warning message. Callers create one per pair, add each clashing branch with AddBranch, then call
' GetWarningMessage.
Imports System.Text

Namespace IntegratorTools
Public Class BranchConflict
    Private ReadOnly _clientID As Integer
    Private ReadOnly _accountID As Integer
    Private ReadOnly _branchNames As List(Of String)
    Public Sub New(clientID As Integer, accountID As Integer)
        _clientID = clientID
        _accountID = accountID
        _branchNames = New List(Of String)()
    End Sub

    ''' <summary>
    ''' Equality looks only at the client and account IDs, so two instances with different branch
    ''' lists still compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim bc = TryCast(obj, BranchConflict)
        If bc Is Nothing Then Return False
        Return _accountID = bc._accountID AndAlso _clientID = bc._clientID
    End Function

    Public Sub AddBranch(branch As String)
        _branchNames.Add(branch)
    End Sub

    Public Function GetWarningMessage() As String
        Dim sb = New StringBuilder()
        ' The localized format receives the client ID as {0} and the account ID as {1}; each
        ' branch then follows on its own bulleted line.
        sb.AppendLine(String.Format(Common.Language.Messages.Instance.Customization.BranchConflictWarningMessage, _clientID, _accountID))
        For Each name In _branchNames
            sb.AppendLine(String.Format("  * {0}", name))
        Next
        Return sb.ToString()
    End Function
End Class
End Namespace
