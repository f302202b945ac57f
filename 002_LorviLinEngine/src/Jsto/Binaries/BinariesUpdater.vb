' Installs the Chromium (CEF) runtime binaries that this process expects, and removes other
' version folders under the binaries root. InstallBinaries refuses to run while several PowerPoint
' processes exist. Otherwise it runs InstallBinariesAsync inside a wait window. That method clears
' the current-version folder and sends the encrypted requirements to a server for an update
' descriptor. It may ask the user to confirm on the main thread, then downloads and extracts the
' zip through a GUID-named temporary folder. CleanUpOldInstallAsync renames and deletes sibling
' folders on a background thread while holding a named mutex.
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Threading
Imports Tools.Licensing
Imports LorviLin.Common
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Network.WebRequest
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Jsto.Exceptions
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports Xilium.CefGlue

Namespace Jsto.Binaries
    Friend Class BinariesUpdater
        Implements IDisposable

        ''' <summary>
        ''' Marks a folder that cleanup has renamed for deletion. CleanUpOldInstall skips folders
        ''' whose names start with this prefix.
        ''' </summary>
        Private Const OldPrefix As String = "old."
        Private ReadOnly _binariesPath As BinariesPath
        Private ReadOnly _chromiumRequirements As ChromiumRequirements
        Private ReadOnly _httpClient As HttpClient

        ''' <summary>
        ''' Being named, this mutex is shared with any other process that opens the same name, so
        ''' only one cleanup can run at a time. It is not taken during installation.
        ''' </summary>
        Private Shared ReadOnly ChromiumUpdaterMutex As New Mutex(False, "lorvilin-jsto-binaries-update")
        ''' <summary>
        ''' Applies only to the download client. When an HttpClient timeout expires it surfaces as
        ''' TaskCanceledException, which InstallBinariesAsync turns into a network error.
        ''' </summary>
        Private Shared ReadOnly ChromiumUpdateTimeout As TimeSpan = TimeSpan.FromMinutes(5)

        Public Sub New(binariesPath As BinariesPath)
            ' Builds the requirements from the running process and uses the shared client handler.
            ' The other overload lets a caller supply both.
            Me.New(binariesPath, GetChromiumRequirements(), HttpClientWrapper.GetClientHandler())
        End Sub

        Public Sub New(binariesPath As BinariesPath, chromiumRequirements As ChromiumRequirements,
                       httpMessageHandler As HttpMessageHandler)
            _binariesPath = binariesPath
            _chromiumRequirements = chromiumRequirements
            ' Only GetBinariesPackageUri uses this client. By default HttpClient also disposes the
            ' handler passed to it, and Dispose releases both.
            _httpClient = New HttpClient(httpMessageHandler)
        End Sub

        Private Shared Function GetChromiumRequirements() As ChromiumRequirements
            Dim currentUserInfo = Tools.UserInfo.GetCurrentInstance()
            Dim chromiumVersion = CefRuntime.GetExpectedCefVersion()
            ' Follows the bitness of the process, not the OS, so a 32-bit process on 64-bit
            ' Windows asks for "x86".
            Dim platform = If(Environment.Is64BitProcess, "x64", "x86")
            Return New ChromiumRequirements(currentUserInfo, chromiumVersion, platform)
        End Function

        Public Sub InstallBinaries()
            ' A count of 0 or 1 proceeds; a count of 2 or more throws before any file is touched.
            Dim processCount = OfficeProcesses.GetOfficeProcesses(OfficeAppType.POWERPOINT, False, False).Count()
            If processCount > 1 Then
                Throw New MultipleInstanceException($"{processCount} PowerPoint processes running")
            End If

            Dim waitWindowViewModel =
                    New AsyncWaitWindowViewModel(Messages.Instance.Jsto.UpdateWindowTitle,
                                                 Messages.Instance.Jsto.CleaningUpBinaries)
            ' The action receives InstallBinariesAsync, whose (IStatusDisplay, IThreadDispatcher)
            ' parameters match the wait window's callback. The view model starts on the
            ' cleaning-up message, which is the method's first step.
            Dim asyncAction = New AsyncWaitWindowAction(AddressOf InstallBinariesAsync, waitWindowViewModel, Nothing)
            Dim binariesInstallWindow = New AsyncWaitWindow(waitWindowViewModel, asyncAction, Engine.Instance)
            binariesInstallWindow.ShowTransitoryDialog(ErrorHandling.PassThrough)
        End Sub

        ''' <summary>
        ''' Shows UI, so InstallBinariesAsync marshals this call onto PowerPoint's main thread. Any
        ''' choice other than confirmation throws UserCancelledOperationException, which travels
        ''' back through that await.
        ''' </summary>
        Private Sub AskUserForDownloadConfirmation()
            Dim userPromptService = NinjectKernel.[Get](Of IUserPromptService)()
            Dim warningParameters = New UserWarningParameters(Messages.Instance.Jsto.DownloadConfirmTitle,
                                                              Messages.Instance.Jsto.DownloadConfirmMessage) _
                .WithCustomConfirmButtonText(Messages.Instance.Common.Proceed)
            Dim userChoice = userPromptService.Warn(warningParameters)
            If userChoice <> Message.UserChoices.Confirmation Then Throw New UserCancelledOperationException()
        End Sub

        Private Shared Function ChromiumVersionEndPoint(requirements As ChromiumRequirements) As String
            ' The requirements are serialized to JSON, AES-encrypted and base64-encoded, then
            ' embedded in the endpoint URL. GetBinariesPackageUri decrypts the reply with the same
            ' cipher type.
            Dim encryptedJson = WebSerializer.ToEncryptedBase64Json(Of ChromiumRequirements, AesManaged)(requirements)
            Return EndPoints.ChromiumUpdateEndPoint(encryptedJson)
        End Function

        Private Shared Sub SetFolderPermission(folderPath As String)
            Dim dInfo = New DirectoryInfo(folderPath)
            Dim ds = New DirectorySecurity()
            ' Each rule inherits to subfolders and files, so everything later written into the
            ' temporary folder gets the same ACL.
            AddSecurityRuleForCurrentUser(FileSystemRights.Modify, ds)
            AddDirectorySecurityRules(WellKnownSidType.AuthenticatedUserSid, FileSystemRights.ReadAndExecute, ds)
            AddDirectorySecurityRules(WellKnownSidType.BuiltinAdministratorsSid, FileSystemRights.FullControl, ds)
            AddDirectorySecurityRules(WellKnownSidType.LocalSystemSid, FileSystemRights.FullControl, ds)
            ' Blocks inheritance from the parent and drops inherited entries. Only the four rules
            ' above apply: the current user can modify, authenticated users can read and execute,
            ' and administrators and SYSTEM have full control.
            ds.SetAccessRuleProtection(True, False)

            dInfo.SetAccessControl(ds)
        End Sub

        ' Done in the background
        Public Function CleanUpOldInstallAsync() As Threading.Tasks.Task
            ' Returns at once. CleanUpOldInstall catches and logs its own exceptions, so the task
            ' normally completes. Running the whole method on one pool thread matters because a
            ' mutex must be released by the thread that acquired it.
            Return Threading.Tasks.Task.Run(AddressOf CleanUpOldInstall)
        End Function

        Private Shared Sub AddSecurityRuleForCurrentUser(rights As FileSystemRights, security As DirectorySecurity)
            Dim currentUser = WindowsIdentity.GetCurrent()
            Dim accessRule = New FileSystemAccessRule(currentUser.Name, rights,
                                                      InheritanceFlags.ContainerInherit _
                                                      Or InheritanceFlags.ObjectInherit, PropagationFlags.None,
                                                      AccessControlType.Allow)
            security.AddAccessRule(accessRule)
        End Sub

        Private Shared Sub AddDirectorySecurityRules(sydType As WellKnownSidType, rights As FileSystemRights, security As DirectorySecurity)
            ' For these local well-known SIDs no domain SID is needed, so Nothing is passed.
            Dim sid = New SecurityIdentifier(sydType, Nothing)
            Dim accessRule = New FileSystemAccessRule(sid, rights, InheritanceFlags.ContainerInherit _
                                                                             Or InheritanceFlags.ObjectInherit,
                                                      PropagationFlags.None, AccessControlType.Allow)
            security.AddAccessRule(accessRule)
        End Sub

        Private Sub CleanUpOldInstall()
            ' Waits at most one second, then gives up instead of blocking. The return sits before
            ' the Try so that ReleaseMutex, which throws when the mutex is not owned, is never
            ' reached.
            If Not ChromiumUpdaterMutex.WaitOne(1000) Then
                Log.Info($"BinariesUpdater CleanUpOldInstall Couldn't acquire mutex. Giving up deletion")
                Return
            End If

            Try
                Dim chromiumDirectory As New DirectoryInfo(_binariesPath.ChromiumBinariesRootFolder)

                ' Returning inside the Try still runs the Finally, so the mutex is released.
                If Not chromiumDirectory.Exists Then Return

                ' Keeps the current-version folder, matched by exact full-path string, and folders
                ' already prefixed. For a root containing A, B (current) and old.C, only A is
                ' processed. Leftover GUID temp folders from DownloadAndExtractBinaries also match
                ' and get removed.
                For Each subDirectory In chromiumDirectory.EnumerateDirectories.Where(
                        Function(dir) dir.FullName <> _binariesPath.ChromiumCurrentVersionBinariesFolder _
                              AndAlso Not dir.Name.StartsWith(OldPrefix))

                    RenameAndRemove(chromiumDirectory, subDirectory)
                Next
            Catch ex As Exception
                Log.Fatal($"BinariesUpdater CleanUpOldInstall Exception while cleaning old folder {_binariesPath.ChromiumBinariesRootFolder}", ex)
            Finally
                ChromiumUpdaterMutex.ReleaseMutex()
            End Try
        End Sub

        ''' <summary>
        ''' Renames root\A to root\old.A first and only then deletes it, so a folder that is in use
        ''' fails at the rename with nothing deleted. Exceptions are logged here, so one failing
        ''' folder does not stop the loop.
        ''' </summary>
        Private Sub RenameAndRemove(chromiumDirectory As DirectoryInfo, subDirectory As DirectoryInfo)
            Try
                Dim fullPath As String = System.IO.Path.Combine(chromiumDirectory.FullName, $"{OldPrefix}{subDirectory.Name}")

                subDirectory.MoveTo(fullPath)

                Dim oldDirectory As New DirectoryInfo(fullPath)
                Try
                    ' If deletion fails partway, the folder is moved back before the exception is
                    ' rethrown and logged.
                    oldDirectory.SaferDeleteFolderAndContent()
                Catch ex As Exception
                    oldDirectory.MoveTo(subDirectory.FullName)
                    Throw
                End Try
            Catch ex As Exception
                Log.Fatal($"BinariesUpdater RenameAndRemove Exception while deleting folder: {subDirectory.FullName}", ex)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The download client is not held here; its Using block disposes it.
            _httpClient.Dispose()
        End Sub

        Public Async Function InstallBinariesAsync(statusDisplay As IStatusDisplay,
                                                   dispatcher As IThreadDispatcher) As Threading.Tasks.Task
            statusDisplay.Details = Messages.Instance.Jsto.CleaningUpBinaries
            ' The current-version folder is emptied before the server is contacted, so a later
            ' failure or cancellation leaves it cleared.
            Call New DirectoryInfo(_binariesPath.ChromiumCurrentVersionBinariesFolder).SaferDeleteContent()

            statusDisplay.Details = Messages.Instance.Jsto.CheckingRequirements
            Log.Info("Starting download of cef Binaries from uri")
            Try
                Dim update As ChromiumUpdate = Await GetBinariesPackageUri()

                ' Only this status aborts early with its own message; every other status continues
                ' to the confirmation check and the download.
                If update.Status = ChromiumUpdateStatus.AutoUpdateDisabled Then
                    Throw New ChromiumUpdateException(Messages.Instance.Jsto.AutoUpdateDisabled)
                End If

                If update.UserShouldConfirm Then
                    Await Engine.PowerPoint.MainThreadDispatcher.InvokeAsync(AddressOf AskUserForDownloadConfirmation)
                End If

                Log.Info($"Starting download of cef Binaries from uri : {update.Url}")
                Await DownloadAndExtractBinaries(update.Url, statusDisplay)
            Catch ex As UserCancelledOperationException
                Log.Error($"{NameOf(UserCancelledOperationException)} while updating cef binaries", ex)
                Throw
            Catch ex As TaskCanceledException
                Log.Fatal($"{NameOf(TaskCanceledException)} while updating cef binaries", ex)
                Throw New ChromiumUpdateException(Messages.Instance.Jsto.NetworkError)
            Catch ex As HttpRequestException
                Log.Fatal($"{NameOf(HttpRequestException)} while updating cef binaries", ex)
                Throw New ChromiumUpdateException(Messages.Instance.Jsto.NetworkError)
            End Try
        End Function

        Public Async Function DownloadAndExtractBinaries(binariesPackageUri As String,
                                                         Optional statusDisplay As IStatusDisplay = Nothing) As Task
            ' Produces root\<guid>\binaries.zip and root\<guid>\binaries. Because the temporary
            ' folder shares the root with the target folder, the final MoveTo stays on one volume,
            ' which directory moves require.
            Dim tempDirectory As String = System.IO.Path.Combine(_binariesPath.ChromiumBinariesRootFolder,
                                                                 Guid.NewGuid().ToString())
            Dim packageFileName As String = System.IO.Path.Combine(tempDirectory, "binaries.zip")
            Dim binariesFolder = Path.Combine(tempDirectory, "binaries")

            Try
                If statusDisplay IsNot Nothing Then
                    statusDisplay.Details = Messages.Instance.Jsto.DownloadingBinaries
                End If

                Using client As New HttpClient(HttpClientWrapper.GetClientHandler)
                    client.Timeout = ChromiumUpdateTimeout
                    Using response = Await client.GetAsync(binariesPackageUri)
                        If Not response.IsSuccessStatusCode Then Throw New HttpRequestException(
                            "Failed to fetch binaries from server")

                        ' The temporary folder is created only after the server answers
                        ' successfully.
                        Directory.CreateDirectory(tempDirectory)
                        SetFolderPermission(tempDirectory)

                        ' CreateNew throws if the file already exists; the fresh GUID folder keeps
                        ' that from happening.
                        Using archive As FileStream = New FileStream(packageFileName, FileMode.CreateNew)
                            Await response.Content.CopyToAsync(archive)
                        End Using
                    End Using
                End Using

                If statusDisplay IsNot Nothing Then
                    statusDisplay.Details = Messages.Instance.Jsto.ExtractingBinaries
                End If

                ' Creates the binaries folder and throws if an archive entry would overwrite a
                ' file that already exists.
                ZipFile.ExtractToDirectory(packageFileName, binariesFolder)
                Log.Info($"cef Binaries downloaded to : {tempDirectory}")

                ' A rename within the root that puts the extracted tree at the current-version
                ' path in one step.
                Call New DirectoryInfo(binariesFolder).MoveTo(_binariesPath.ChromiumCurrentVersionBinariesFolder)

                Log.Info($"Moved cef Binaries to : {_binariesPath.ChromiumCurrentVersionBinariesFolder}")
            Finally
                ' Runs on success and on failure. After a success the binaries subfolder has
                ' already moved away, so mainly the zip is left to remove.
                Call New DirectoryInfo(tempDirectory).SaferDeleteContent()
            End Try
        End Function

        ''' <summary>
        ''' Uses the instance client with its default timeout. The encrypted reply body is decrypted
        ''' and deserialized into the ChromiumUpdate whose status, confirmation flag and URL drive
        ''' InstallBinariesAsync.
        ''' </summary>
        Private Async Function GetBinariesPackageUri() As Task(Of ChromiumUpdate)
            Log.Info($"Fetching CEF package with the following parameters: {_chromiumRequirements.Version}, {_chromiumRequirements.Platform}")
            Dim endPoint = ChromiumVersionEndPoint(_chromiumRequirements)
            Using response = Await _httpClient.GetAsync(endPoint)
                If Not response.IsSuccessStatusCode Then
                    ' InstallBinariesAsync does not translate this exception, so callers see the
                    ' server's status code.
                    Throw New ChromiumUpdateRequestException(response.StatusCode)
                End If

                Dim fetchedPackageUri = Await response.Content.ReadAsStringAsync()

                Dim decryptedContent = StringEncryption(Of AesManaged).Decrypt(fetchedPackageUri)
                Dim update = JsonSerializer(Of ChromiumUpdate).Deserialize(decryptedContent)

                Return update
            End Using
        End Function
    End Class
End Namespace
