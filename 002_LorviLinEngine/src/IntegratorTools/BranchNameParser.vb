' Turns a repository branch name into client or account info. A name is either "Blank" or
' "ClientName#id/AccountName#id" or "ClientName#id/Default", with underscores in names standing
' for spaces; EncodeName does the reverse mapping.
Imports System.Text.RegularExpressions
Imports LorviLin.Common.Language

Namespace IntegratorTools
Friend Class BranchNameParser
    Public Const IgnorePrefix As String = "zzOld/"
    Public Const BlankBranchName As String = "Blank"
    ''' <summary>
    ''' For example "Acme_Co#12/Default" matches without an accountId group, while
    ''' "Acme_Co#12/Shop#7" fills both ID groups.
    ''' </summary>
    Private Shared ReadOnly BranchNameRegex As New Regex("^(?<clientName>.*)#(?<clientId>\d+)\/((?<accountName>.*)#(?<accountId>\d+)|Default)$", RegexOptions.Compiled)

    <DebuggerNonUserCode>
    Public Shared Function ParseBranchName(branchName As String) As IBasicClientInfo
        If (String.IsNullOrWhiteSpace(branchName)) Then
            Throw New Exception(Messages.Instance.Customization.EmptyBranchName)
        End If

        ' Branches under the ignore prefix are rejected with the bad-format message even if the
        ' rest would parse.
        If (branchName.StartsWith(IgnorePrefix)) Then
            Throw New Exception(String.Format(Messages.Instance.Customization.BadBranchNameFormat, branchName))
        End If

        ' The exact name "Blank" is checked before the regex, because it would never match the
        ' pattern.
        If (branchName = BlankBranchName) Then
            Return Controller.AccountManagementController.BlankBranchAccountInfo()
        End If

        Dim match = BranchNameRegex.Match(branchName)
        If Not match.Success Then
            Throw New Exception(String.Format(Messages.Instance.Customization.BadBranchNameFormat, branchName))
        End If

        Dim clientId = Integer.Parse(match.Groups("clientId").Value)
        Dim clientName = DecodeName(match.Groups("clientName").Value)
        ' The accountId group only succeeds for the "Name#id" form; "Default" yields client-level
        ' info, as in "Acme_Co#12/Default" giving client 12 named "Acme Co".
        If match.Groups("accountId").Success Then
            Return New AccountWithBasicInfo(clientId, clientName, Integer.Parse(match.Groups("accountId").Value), DecodeName(match.Groups("accountName").Value))
        End If

        Return New ClientWithBasicInfo(clientId, clientName)
    End Function

    Private Shared Function DecodeName(name As String) As String
        Return name.Replace("_", " ")
    End Function

    Public Shared Function EncodeName(name As String) As String
        Return name.Replace(" ", "_")
    End Function

End Class
End Namespace
