' Client identity with an editable name and id, plus read-only display and default branch names.
Namespace IntegratorTools
    Public Interface IBasicClientInfo
        Property ClientName As String
        Property ClientId As Integer
        ReadOnly Property DisplayName As String
        ReadOnly Property DefaultBranchName As String
    End Interface
End Namespace
