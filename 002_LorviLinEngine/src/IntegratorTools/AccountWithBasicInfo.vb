' Pairs a client with one of its accounts, so that the account's branch and display names carry
' both levels.
Namespace IntegratorTools
    Public Class AccountWithBasicInfo
        Implements IBasicClientInfo

        Public Property ClientName As String Implements IBasicClientInfo.ClientName
        Public Property ClientId As Integer Implements IBasicClientInfo.ClientId
        Public Property AccountName As String
        Public Property AccountId As Integer

        Public Sub New(clientId As Integer, clientName As String, accountId As Integer, accountName As String)
            Me.ClientId = clientId
            Me.ClientName = clientName
            Me.AccountId = accountId
            Me.AccountName = accountName
        End Sub

        ''' <summary>
        ''' Shows only the account name; the client name appears only in the branch name.
        ''' </summary>
        Public ReadOnly Property DisplayName As String Implements IBasicClientInfo.DisplayName
            Get
                Return AccountName
            End Get
        End Property

        ''' <summary>
        ''' Encode the name of the account for its branch name
        ''' </summary>
        Public ReadOnly Property DefaultBranchName As String Implements IBasicClientInfo.DefaultBranchName
            Get
                ' For client 4 named C and account 9 named A this gives
                ' EncodeName(C)#4/EncodeName(A)#9: the client part, a slash, then the account
                ' part, each ending in #id.
                Return $"{BranchNameParser.EncodeName(Me.ClientName)}#{Me.ClientId}/{BranchNameParser.EncodeName(Me.AccountName)}#{Me.AccountId}"
            End Get
        End Property

    End Class
End Namespace
