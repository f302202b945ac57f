' Treats client customizations as Git branches of one repository, sending each Git step to
' GitHelper and each name to BranchNameParser. Branch names are parsed into client or account
' infos, which give display names and an index keyed by (clientId, accountId); names that fail to
' parse are skipped or shown raw. Switching and creating fetch first, then check out, then pull or
' push; saving commits and pushes the current branch and restores the previous version if the push
' fails. The current customization comes from the repository holding the config folder, with
' message fallbacks when Git or the repository is missing. Two further methods rewrite the stored
' client code and the account settings.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Config.FileSystem
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.AccountSettings.Settings
Imports LorviLin.Engine.IntegratorTools
Imports LorviLin.Engine.IntegratorTools.Git
Imports LorviLin.Engine.IntegratorTools.ViewModels
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.Tools.AutoUpdate

Namespace IntegratorTools.Service

    ''' <summary>
    ''' Defines a service for switching between branches, branches here represent a customization for a specific client.
    ''' </summary>
    Public Class CustomizationService
        ''' <summary>
        ''' Each customization is a remote branch, so the remote branch names are the full list of
        ''' customizations.
        ''' </summary>
        Public Shared Function GetCustomizationBranches(repositoryPath As String) As List(Of String)
            Return GitHelper.GetRemoteBranchNames(repositoryPath)
        End Function

        Public Shared Sub SwitchCustomization(repositoryPath As String, branchName As String)
            ' Fetching first makes the remote branch known locally before checkout; the pull then
            ' brings the checked-out branch up to date.
            GitHelper.FetchRemote(repositoryPath)
            GitHelper.CheckoutBranch(repositoryPath, branchName)
            GitHelper.PullBranch(repositoryPath, branchName)
        End Sub

        Public Shared Sub SaveCustomization(repositoryPath As String, message As String)
            ' Commits before pushing, so a failed push leaves a local commit that the Catch below
            ' undoes.
            GitHelper.AddAndCommitFiles(repositoryPath, message)

            Try
                GitHelper.PushBranch(repositoryPath, GitHelper.GetCurrentBranchName(repositoryPath))
            Catch ex As Exception
                ' Restores the previous version so the working copy does not keep a commit the
                ' remote never received, then rethrows the original exception.
                GitHelper.RestorePreviousVersion(repositoryPath)
                Throw
            End Try
        End Sub

        Public Shared Sub CreateNewCustomization(repositoryPath As String, infos As IBasicClientInfo, sourceBranchName As String)
            ' Fetches so the source branch is current; the new branch is named after the infos'
            ' DefaultBranchName and pushed right away under that name.
            GitHelper.FetchRemote(repositoryPath)
            GitHelper.CheckoutNewBranch(repositoryPath, infos.DefaultBranchName, sourceBranchName)
            GitHelper.PushBranch(repositoryPath, infos.DefaultBranchName)
        End Sub

        ''' <summary>
        ''' Folds the branch names into a dictionary keyed by (clientId, accountId), using 0 as the
        ''' account id for client-level branches; the first branch for a key wins. Later branches
        ''' with the same key are not added but are recorded in the caller's conflictList, which
        ''' this method changes in place.
        ''' </summary>
        Public Shared Function FilterClientAndAccountCustomizationBranches(configBranches As List(Of String), conflictList As List(Of BranchConflict)) As Dictionary(Of (clientId As Integer, accountId As Integer), String)
            Return configBranches.Aggregate(New Dictionary(Of (clientId As Integer, accountId As Integer), String),
                          Function(dict, branchName)
                              Dim params = TryParseBranchName(branchName)

                              If params Is Nothing Then
                                  ' Names that fail to parse are dropped without a record.
                                  Return dict
                              End If

                              Dim key = (params.ClientId, If(TypeOf params Is AccountWithBasicInfo, DirectCast(params, AccountWithBasicInfo).AccountId, 0))

                              If dict.ContainsKey(key) Then
                                  ' Lookup relies on BranchConflict equality by its two ids, so a
                                  ' fresh instance finds the one already in the list.
                                  Dim branchConflict As New BranchConflict(key.Item1, key.Item2)

                                  If conflictList.Contains(branchConflict) Then
                                      ' A third or later branch for a key joins the existing
                                      ' conflict, which already holds the earlier names.
                                      conflictList.Single(Function(br) br.Equals(branchConflict)).AddBranch(branchName)
                                  Else
                                      ' On the first clash both names go in: the new one and the
                                      ' one kept in the dictionary. Two branches both parsing to
                                      ' client 3 with no account give key (3, 0); the first stays
                                      ' in the dictionary and the conflict lists both.
                                      branchConflict.AddBranch(branchName)
                                      branchConflict.AddBranch(dict(key))
                                      conflictList.Add(branchConflict)
                                  End If

                              Else
                                  dict.Add(key, branchName)
                              End If

                              Return dict
                          End Function)
        End Function

        Public Shared Function GetBranchDisplayNames(configBranches As List(Of String)) As List(Of BranchViewModel)
            Return configBranches.Select(Function(branchName)
                                             Dim infos As IBasicClientInfo = TryParseBranchName(branchName)
                                             ' Names that fail to parse keep their raw branch name
                                             ' as display name.
                                             Dim displayName As String = If(infos Is Nothing, branchName, GetClientOrAccountDisplayName(infos))
                                             Return New BranchViewModel(branchName, displayName)
                                         End Function).ToList()
        End Function

        Public Shared Function GetCurrentCustomization() As String
            Try
                ' The repository is the folder above the config folder.
                Return GetActiveBranchInfo(ConfigFolder.Parent.FullName).DisplayName

            Catch ex As RepositoryManagement.RepositoryManagerNotFoundException
                Common.Logging.Log.Error("Git path not found", ex)
                Return Messages.Instance.Customization.GitNotInstalled
            Catch ex As RepositoryManagement.NotInRepositoryException
                Common.Logging.Log.Error("Not a valid Git repository", ex)
                Return Messages.Instance.Customization.NotAGitRepository
            Catch ex As Exception
                Common.Logging.Log.Error("Couldn't determine the current account name, trying to get raw branch name", ex)
                ' Parsing may fail on a branch name outside the expected format; the raw name is
                ' still more useful than an error message.
                Return TryGetRawBranchName()
            End Try
        End Function

        Private Shared Function GetActiveBranchInfo(repositoryPath As String) As IBasicClientInfo
            Dim branchName As String = GitHelper.GetCurrentBranchName(repositoryPath)
            ' Not guarded: a parse failure propagates to GetCurrentCustomization, which handles
            ' it.
            Return BranchNameParser.ParseBranchName(branchName)
        End Function

        Private Shared Function TryGetRawBranchName() As String
            Try
                Return GitHelper.GetCurrentBranchName(ConfigFolder.Parent.FullName)
            Catch ex As Exception
                Common.Logging.Log.Error("Couldn't get branch name", ex)
                ' Last fallback, so GetCurrentCustomization always returns text and never throws.
                Return Messages.Instance.Customization.ReadBranchNameError
            End Try
        End Function

        Private Shared Function GetClientOrAccountDisplayName(infos As IBasicClientInfo) As String
            If TypeOf infos Is AccountWithBasicInfo Then
                Dim accountInfo = DirectCast(infos, AccountWithBasicInfo)
                ' "Client - Account" for account branches; client branches use the plain client
                ' name, without the " (default)" suffix DisplayName would add.
                Return String.Format("{0} - {1}", accountInfo.ClientName, accountInfo.AccountName)
            Else
                Return infos.ClientName
            End If
        End Function

        ''' <summary>
        ''' Failed parses are expected here, so the debugger steps over this method instead of
        ''' stopping inside it.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Function TryParseBranchName(branchName As String) As IBasicClientInfo
            Try
                Return BranchNameParser.ParseBranchName(branchName)
            Catch
                ' Any exception means the name is not a customization branch; callers test for
                ' Nothing.
                Return Nothing
            End Try
        End Function

        Public Shared Sub UpdateClientCode(clientCode As String)
            ' Read, change one field, write back, so the other client settings in the file are
            ' kept.
            Dim settingsFilePath = Path.Combine(InstallFolder, "ApplicationSettings.bin")
            Dim clientSettings = Config.ClientSettings.ClientSettingsParser.Deserialize(settingsFilePath)

            clientSettings.ClientCode = clientCode

            Config.ClientSettings.ClientSettingsParser.Serialize(clientSettings, settingsFilePath)
        End Sub

        Public Shared Sub UpdateSettings(newSettings As PersistableSettings)
            ' The six current values are read before saving, because saving and resetting user
            ' settings can replace them.
            Dim backup_libraryRoots As List(Of LibraryRootSettings) = EffectiveSettings.Instance.LibraryRoots
            Dim backup_contentSources = EffectiveSettings.Instance.ContentSources
            Dim backup_updateChannel As WebUpdate.UpdateChannel = EffectiveSettings.Instance.UpdateChannel
            Dim backup_repoPath As String = EffectiveSettings.Instance.RepositoryPath
            Dim backup_sp_config = EffectiveSettings.Instance.SharePointApp
            Dim backup_pbi_config = EffectiveSettings.Instance.PowerBiApp

            Try
                EffectiveSettings.Instance.SaveAccountWebSettings(newSettings)
                EffectiveSettings.Instance.ResetUserSettings()
            Finally
                EffectiveSettings.Instance.LibraryRoots = backup_libraryRoots
                EffectiveSettings.Instance.ContentSources = backup_contentSources
                EffectiveSettings.Instance.UpdateChannel = backup_updateChannel
                ' The repository path and the SharePoint and Power BI values are put back only
                ' when the user does not take the repository path from the server; otherwise
                ' whatever the save and reset produced is kept.
                If Not Config.LocalSettings.UserSettings.Instance.GetRepositoryPathFromServer Then
                    EffectiveSettings.Instance.RepositoryPath = backup_repoPath
                    EffectiveSettings.Instance.SharePointApp = backup_sp_config
                    EffectiveSettings.Instance.PowerBiApp = backup_pbi_config
                End If
            End Try

        End Sub

    End Class
End Namespace
