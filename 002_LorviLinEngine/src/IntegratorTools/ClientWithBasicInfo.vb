' Describes a client without an account, whose customization is the client's default branch.
Namespace IntegratorTools
    Public Class ClientWithBasicInfo
        Implements IBasicClientInfo

        Public Property ClientName As String Implements IBasicClientInfo.ClientName
        Public Property ClientId As Integer Implements IBasicClientInfo.ClientId

        Public Sub New(clientId As Integer, clientName As String)
            Me.ClientId = clientId
            Me.ClientName = clientName
        End Sub

        Public ReadOnly Property DisplayName As String Implements IBasicClientInfo.DisplayName
            Get
                ' A client named Acme shows as "Acme (default)", which marks the client-level
                ' branch apart from account branches.
                Return String.Format("{0} (default)", Me.ClientName)
            End Get
        End Property

        ''' <summary>
        ''' Encode the name of the client for its branch name
        ''' </summary>
        Public ReadOnly Property DefaultBranchName As String Implements IBasicClientInfo.DefaultBranchName
            Get
                ' Client 4 named C gives EncodeName(C)#4/Default; the fixed "Default" segment
                ' takes the place of an account part.
                Return String.Format("{0}#{1}/Default", BranchNameParser.EncodeName(Me.ClientName), Me.ClientId)
            End Get
        End Property

    End Class
End Namespace
