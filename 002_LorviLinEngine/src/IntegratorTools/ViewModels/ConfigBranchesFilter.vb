Namespace IntegratorTools.ViewModels
    ''' <summary>
    ''' The configuration branches a new customization can start from, filtered by the search text.
    ''' WithConfigBranches gives a new filter with the branches read again; WithSearchText returns
    ''' the same filter, so calls chain before FilterConfigBranches.
    ''' </summary>
    Public Class ConfigBranchesFilter
        Private ReadOnly _branches As List(Of BranchViewModel)
        Private _searchText As String = ""

        Public Sub New(branches As List(Of BranchViewModel))
            _branches = If(branches, New List(Of BranchViewModel))
        End Sub

        Public Function WithConfigBranches(branches As List(Of BranchViewModel)) As ConfigBranchesFilter
            Return New ConfigBranchesFilter(branches).WithSearchText(_searchText)
        End Function

        Public Function WithSearchText(searchText As String) As ConfigBranchesFilter
            _searchText = If(searchText, "").Trim()
            Return Me
        End Function

        ''' <summary>The branches whose display or branch name holds the search text, ignoring case; all when it is empty.</summary>
        Public Function FilterConfigBranches() As List(Of BranchViewModel)
            If _searchText = "" Then Return _branches.ToList()
            Return _branches.Where(Function(branch) Contains(branch.DisplayName) OrElse Contains(branch.BranchName)).ToList()
        End Function

        Private Function Contains(text As String) As Boolean
            Return text IsNot Nothing AndAlso text.IndexOf(_searchText, StringComparison.OrdinalIgnoreCase) >= 0
        End Function
    End Class
End Namespace
