Namespace IntegratorTools.ViewModels
''' <summary>
''' Pairs a backend branch name with the name shown in lists; creation uses BranchName.
''' </summary>
Public Class BranchViewModel
    Public Sub New(ByVal branchName As String, ByVal displayName As String)
        Me.BranchName = branchName
        Me.DisplayName = displayName
    End Sub

    '''<summary>
    ''' Gets or sets the name of the branch in the backed
    '''</summary>
    Public Property BranchName As String

    Public Property DisplayName As String

End Class
End Namespace
