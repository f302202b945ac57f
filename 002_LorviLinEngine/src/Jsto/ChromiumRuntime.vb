' Loads and starts the Chromium Embedded Framework runtime once per process, installing or
' repairing its binaries first when validation fails. Initialize takes a named system mutex.
' CheckAndInitializeRuntime then validates or installs the binaries, loads the native library and
' checks its API hash. It hands off to InitializeRuntime, which configures settings, starts CEF
' and registers https scheme handlers for the two internal domains. A shared _initialized flag
' makes later calls return at once; InitializeFromTests is a separate test path that prepares
' binaries and builds TypeScript assets in parallel, and TryUninstall deletes the installed binary
' folders.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports LorviLin.Common.Config
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.RepositoryManagement
Imports LorviLin.Engine.Jsto.Binaries
Imports LorviLin.Engine.Jsto.Exceptions
Imports LorviLin.Engine.Jsto.Handlers
Imports Xilium.CefGlue

Namespace Jsto
    Public Class ChromiumRuntime
        ''' <summary>
        ''' Host name answered by the main https scheme handler, and also the name of the system
        ''' mutex, so other processes can open the same mutex by this name.
        ''' </summary>
        Public Const JstoDomain As String = "lorvilin-jsto"
        Private Const ComJstoDomain As String = "lorvilin-jsto-com"
        ''' <summary>
        ''' Read without the mutex as a fast path and read again once the mutex is held.
        ''' </summary>
        Private Shared _initialized As Boolean = False
        ''' <summary>
        ''' Created not owned; Initialize and InitializeFromTests acquire it around the flag check.
        ''' </summary>
        Private Shared ReadOnly ChromiumMutex As Mutex = New Mutex(False, JstoDomain)
        Private Shared ReadOnly BinariesPath As New BinariesPath(FileSystem.ChromiumBinariesFolder)

        ''' <summary>
        ''' If the mutex is not acquired within one second the method returns silently with the
        ''' runtime still uninitialized; a later call will try again.
        ''' </summary>
        Public Shared Sub Initialize()
            If _initialized Then Return
            If Not ChromiumMutex.WaitOne(1000) Then Return
            Try
                ' Checked again under the mutex because another caller may have finished
                ' initialization while this one was waiting.
                If _initialized Then Return
                CheckAndInitializeRuntime()
                ' Reached only when CheckAndInitializeRuntime did not throw; on failure the flag
                ' stays False and Finally still releases the mutex.
                _initialized = True
            Finally
                ChromiumMutex.ReleaseMutex()
            End Try
        End Sub

        Private Shared Sub CheckAndInitializeRuntime()
            Try
                Helpers.LogHelper.TryRotateLogs()
                LogStep("Initializing...")
                Dim validator = New BinariesValidator(BinariesPath)
                Using binariesInstaller = New BinariesUpdater(BinariesPath)
                    Try
                        ' A CorruptedBinariesException only logs the folder contents and is
                        ' rethrown, while any other ChromiumException triggers a reinstall
                        ' followed by a second check whose failure propagates to the outer
                        ' handler.
                        validator.CheckInstall()
                    Catch ex As CorruptedBinariesException
                        validator.LogBinariesContent()
                        Throw
                    Catch ex As ChromiumException
                        Log.Error(ex.Message)
                        LogStep("Installing chromium binaries...")
                        binariesInstaller.InstallBinaries()
                        validator.CheckInstall()
                    Finally
                        ' Runs whether validation or installation succeeded or failed; the cleanup
                        ' task is started and not awaited.
                        binariesInstaller.CleanUpOldInstallAsync().FireAndForget()
                    End Try
                End Using

                ' The native library must be loaded from the current-version folder before its API
                ' hash can be compared.
                CefRuntime.Load(BinariesPath.ChromiumCurrentVersionBinariesFolder)

                Try
                    CefRuntime.CheckVersionByApiHash()
                Catch ex As CefVersionMismatchException
                    Throw New MultipleChromiumVersionException($"another cef version has been detected: : {ex.Message}", ex)
                End Try

                InitializeRuntime()
            Catch ex As Exception
                ' Every failure is logged as fatal and rethrown, so Initialize leaves _initialized
                ' False.
                Log.Fatal($"{NameOf(CefRuntime)}", ex)
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Shared by Initialize and InitializeFromTests; it loads the library itself because the
        ''' test path reaches it without going through CheckAndInitializeRuntime.
        ''' </summary>
        Private Shared Sub InitializeRuntime()
            CefRuntime.Load(BinariesPath.ChromiumCurrentVersionBinariesFolder)
            ' CEF runs its own message loop thread, renders off-screen and paints a fully
            ' transparent background; subprocess, resource and locale paths all come from the
            ' current binaries folder, and the locale follows the add-in UI culture.
            Dim settings As New CefSettings() With {
                .LogFile = FileSystem.ChromiumLog,
                .LogSeverity = CefLogSeverity.Warning,
                .Locale = Common.Language.LangManager.LorviLinUICulture.ToString(),
                .MultiThreadedMessageLoop = True,
                .WindowlessRenderingEnabled = True,
                .BrowserSubprocessPath = BinariesPath.BrowserExecutablePath,
                .BackgroundColor = New CefColor(0, 0, 0, 0),
                .ResourcesDirPath = BinariesPath.ResourcesDirPath,
                .LocalesDirPath = BinariesPath.LocalesDirPath
            }
            ' A one-element argument array whose only entry is Nothing.
            Dim mainArgs As New CefMainArgs(New String(0) {})

            Dim app = New JstoApp()
            ' IntPtr.Zero passes no sandbox information.
            CefRuntime.Initialize(mainArgs, settings, app, IntPtr.Zero)
            AddRuntimeHandlers()
        End Sub

        Private Shared Sub AddRuntimeHandlers()
            ' The factory delegate creates a new RequestResourceHandler for each request; both
            ' handlers are registered for https only.
            CefRuntime.RegisterSchemeHandlerFactory("https", JstoDomain, New SchemeHandlerFactory(Function() New RequestResourceHandler()))
            CefRuntime.RegisterSchemeHandlerFactory("https", ComJstoDomain, New ComSchemeHandlerFactory())
        End Sub

        Private Shared Sub LogStep(message As String)
            Log.Info($"{NameOf(ChromiumRuntime)} {message}")
        End Sub

        ''' <summary>
        ''' Runs npm.cmd run build in the given project folder on a thread-pool task, locating
        ''' npm.cmd through Executable.GetPathOrThrow; a non-zero exit code faults the returned task
        ''' with that code in its message.
        ''' </summary>
        Private Shared Function BuildTypeScript(tsProjectPath As String) As Task
            Return Task.Run(
                Sub()
                    Dim process As New Process() With {
                        .StartInfo = New ProcessStartInfo() With {
                             .CreateNoWindow = True,
                             .UseShellExecute = False,
                             .FileName = Executable.GetPathOrThrow(NameOf(Executable.nodejs), "npm.cmd"),
                             .StandardOutputEncoding = Text.Encoding.UTF8,
                             .Arguments = "run build",
                             .WorkingDirectory = tsProjectPath,
                             .RedirectStandardOutput = True,
                             .RedirectStandardError = True
                         }
                    }
                    process.Start()

                    process.WaitForExit()

                    If process.ExitCode <> 0 Then _
                        Throw New Exception("Failed to build TypeScript assets, exit code: " & process.ExitCode)

                End Sub)
        End Function

        ''' <summary>
        ''' Deletes the current-version folder first and then the root binaries folder; any
        ''' exception is logged as a warning and swallowed, so callers never see a failure.
        ''' </summary>
        Public Shared Sub TryUninstall()
            Try
                Dim chromiumCurrentVersionDirectory = New DirectoryInfo(BinariesPath.ChromiumCurrentVersionBinariesFolder)
                Log.Info($"Attempting to delete Chromium binaries in {chromiumCurrentVersionDirectory.FullName}")
                chromiumCurrentVersionDirectory.TrySaferDeleteFolderAndContent()

                Dim chromiumRootBinariesDirectory = New DirectoryInfo(BinariesPath.ChromiumBinariesRootFolder)
                Log.Info($"Attempting to delete Chromium binaries root folder: {chromiumRootBinariesDirectory.FullName}")
                chromiumRootBinariesDirectory.TrySaferDeleteFolderAndContent()
            Catch ex As Exception
                Log.Warning("An exception was thrown while deleting Chromium binaries", ex)
            End Try
        End Sub

        Public Shared Async Function InitializeFromTests(tsProjectPath As String) As Task
            If Not EnvironmentDetector.IsRunningFromTests Then Throw New Exception("This method should only be used in integration tests")

            If _initialized Then Return
            ' As in Initialize, a timed-out wait returns without initializing.
            If Not ChromiumMutex.WaitOne(1000) Then Return
            If _initialized Then Return
            ' The flag is set before the runtime starts, so a concurrent or later call returns at
            ' once while this one is still preparing. The mutex is released before the first Await
            ' because a Mutex must be released by the thread that acquired it.
            _initialized = True
            ChromiumMutex.ReleaseMutex()

            ' Both tasks are started before either is awaited, so binary preparation and the
            ' TypeScript build overlap.
            Dim validateOrInstallTask = ValidateOrInstallTestSetup()
            Dim buildTypeScriptTask = BuildTypeScript(tsProjectPath)
            Await TaskExtensions2.WhenAllOrWhenFirstFailAsync(validateOrInstallTask, buildTypeScriptTask)

            ' Unlike Initialize, this path skips log rotation and the API hash check.
            InitializeRuntime()

            ' Tests get an extra handler for the http scheme on host localhost, answered by
            ' TestingRequestResourceHandler, in addition to the two https handlers.
            CefRuntime.RegisterSchemeHandlerFactory(
                "http",
                "localhost",
                New SchemeHandlerFactory(Function() New TestingRequestResourceHandler()))
        End Function

        Private Shared Async Function ValidateOrInstallTestSetup() As Task
            Dim validator = New BinariesValidator(BinariesPath)
            ' Returns without downloading when the installed binaries pass validation; otherwise
            ' the archive named after CefPackageName is downloaded and extracted.
            If validator.TryCheckInstall() Then Return

            Using binariesInstaller = New BinariesUpdater(BinariesPath, Nothing, Common.Network.WebRequest.HttpClientWrapper.GetClientHandler())
                Dim blob = $"https://updates.example/cef-package/{BinariesPath.CefPackageName}.zip"
                Await binariesInstaller.DownloadAndExtractBinaries(blob, Nothing)
            End Using
        End Function
    End Class
End Namespace
