Imports LorviLin.Common.RepositoryManagement

Namespace IntegratorTools.Git

    ''' <summary>
    ''' A helper class to deal with git
    ''' </summary>
    Friend NotInheritable Class GitHelper

        ''' <summary>
        ''' The private constructor stops instances from being created. Every member is Shared, and
        ''' each one only forwards to RepositoryManager, which uses "config" where this class says
        ''' "branch".
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Function to get the current branch name of the repository
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository</param>
        ''' <returns>a string which is the current branch name</returns>
        Friend Shared Function GetCurrentBranchName(repositoryPath As String) As String
            Return RepositoryManager.GetCurrentConfigName(repositoryPath)
        End Function

        ''' <summary>
        ''' Function to get the remote branches of the repository
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository to check</param>
        Friend Shared Function GetRemoteBranchNames(repositoryPath As String) As List(Of String)
            Return RepositoryManager.GetRemoteConfigNames(repositoryPath)
        End Function

        ''' <summary>
        ''' Function to get the library names of the current branch
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository</param>
        ''' <returns>a list of the library names</returns>
        Friend Shared Function GetCurrentBranchLibraryNames(repositoryPath As String) As List(Of String)
            Return RepositoryManager.GetCurrentLibraryNames(repositoryPath)
        End Function

        ''' <summary>
        ''' Function to get the pending changes in the repository
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository</param>
        Friend Shared Function GetPendingChanges(repositoryPath As String) As List(Of FileChanged)
            Return RepositoryManager.GetPendingChanges(repositoryPath)
        End Function

        ''' <summary>
        ''' Function to fetch the remote branches
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository to fetch</param>
        Friend Shared Sub FetchRemote(repositoryPath As String)
            ' Any value returned by GetRemoteConfigs is not used here. Callers that need the names
            ' use GetRemoteBranchNames.
            RepositoryManager.GetRemoteConfigs(repositoryPath)
        End Sub

        ''' <summary>
        ''' Function to Checkout on a branch
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository checkout</param>
        ''' <param name="branchName">the name of the branch</param>
        Friend Shared Sub CheckoutBranch(repositoryPath As String, branchName As String)
            RepositoryManager.LoadConfig(repositoryPath, branchName)
        End Sub

        ''' <summary>
        ''' Function to Checkout on a new branch
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository checkout</param>
        ''' <param name="newBranch">the name of the branch we want to create</param>
        ''' <param name="sourceBranch">the name of the branch where we create the new branch</param>
        Friend Shared Sub CheckoutNewBranch(repositoryPath As String, newBranch As String, sourceBranch As String)
            ' newBranch is passed before sourceBranch, matching this method's own parameter order.
            ' Swapping them at a call site would create the branch from the wrong source.
            RepositoryManager.CreateNewConfig(repositoryPath, newBranch, sourceBranch)
        End Sub

        ''' <summary>
        ''' Function to push a branch
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository push</param>
        ''' <param name="branchName">the name of the branch we want to push</param>
        Friend Shared Sub PushBranch(repositoryPath As String, branchName As String)
            ' Pushing a branch is done through PublishConfig. No separate commit is made here, so
            ' unsaved changes are not added by this call.
            RepositoryManager.PublishConfig(repositoryPath, branchName)
        End Sub

        ''' <summary>
        ''' Function to pull a branch
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository pull</param>
        ''' <param name="branchName">the name of the branch we want to pull</param>
        Friend Shared Sub PullBranch(repositoryPath As String, branchName As String)
            ' Pulling a branch is done through SynchronizeConfig, with the same branch name for
            ' local and remote.
            RepositoryManager.SynchronizeConfig(repositoryPath, branchName)
        End Sub

        ''' <summary>
        ''' Function to add and commit files
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository </param>
        ''' <param name="message">the commit message</param>
        Friend Shared Sub AddAndCommitFiles(repositoryPath As String, message As String)
            ' No file list is taken. What gets added and committed is decided entirely by
            ' SaveAllChanges.
            RepositoryManager.SaveAllChanges(repositoryPath, message)
        End Sub

        ''' <summary>
        ''' Function to restore the previous version of the library
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository </param>
        Friend Shared Sub RestorePreviousVersion(repositoryPath As String)
            ' Only the repository path is passed, with no branch or library name.
            RepositoryManager.RestorePreviousVersion(repositoryPath)
        End Sub

        ''' <summary>
        ''' Function to discard all the changes
        ''' </summary>
        ''' <param name="repositoryPath">the path of the repository </param>
        Friend Shared Sub Discard(repositoryPath As String)
            ' Nothing is checked or confirmed here before Discard is called.
            RepositoryManager.Discard(repositoryPath)
        End Sub

    End Class

End Namespace
