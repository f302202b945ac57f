' Installs customizations behind a wait window and rolls the configuration back when an install
' does not finish. Install refuses to run while other LorviLin apps from this install are open.
' Otherwise it runs InstallNow on a worker thread and then RestoreIfNeeded. InstallNow backs up
' the current configuration before copying new files. The shared backup path also serves as the
' rollback flag: it is set after the backup and cleared only after a successful copy.
Imports System.IO
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Processes
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Stats.Tracking

Namespace Config.UpdateSystem.Controllers.UIControllers

    Public Class UICustomizationInstaller
        ''' <summary>
        ''' Holds a value only between a completed backup and a completed install, and
        ''' NeedToRestoreConfig reads it to decide on a rollback. The field is shared and is reset
        ''' at the start of each InstallNow.
        ''' </summary>
        Private Shared _configBackupPath As String

        ''' <summary>
        ''' Installs in list order and returns the first non-success status, leaving later
        ''' customizations uninstalled. An empty list returns Success.
        ''' </summary>
        Public Shared Function InstallMultiple(customizationsToInstall As List(Of Customization)) As InstallStatus
            Dim i = 0
            For Each customizationToInstall As Customization In customizationsToInstall
                i += 1
                Dim result = Install(i, customizationToInstall)
                If result <> InstallStatus.Success Then Return result
                Log.Info($"[ConfigUpdate] Update successful: {customizationToInstall.Name}, date: {customizationToInstall.ExportDate}.")
            Next
            Return InstallStatus.Success
        End Function

        Public Shared Function Install(extractFolder As String, customizationToInstall As Customization) As InstallStatus
            Try
                Dim installResult As InstallStatus
                ' A count above one means another app is open besides the current one, so the user
                ' is asked to close them. The Finally block still logs Install End for this early
                ' return.
                If OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall() > 1 Then Return InstallStatus.CloseOfficeApps
                CustomizationLogger.Log("Install Start", customizationToInstall.UIName, customizationToInstall.User, customizationToInstall.ExportDate, extractFolder)
                StatsTracker.TrackSingleAction(LorviLinActions.CustomizationInstall)
                Log.Info("[ConfigUpdate] Installing new customization")
                Dim vm = New AsyncWaitWindowViewModel(Messages.Instance.CustomizationExchange.InstallWait.Title, Nothing)
                Dim installAsync = Async Function(sd As IStatusDisplay, td As IThreadDispatcher) As Task
                                       ' Preset so that the caller sees UserCanceled if the dialog
                                       ' ends before InstallNow assigns a result.
                                       installResult = InstallStatus.UserCanceled
                                       ' The file work runs off the dispatcher thread, and the
                                       ' restore check runs afterwards whatever InstallNow
                                       ' returned.
                                       Await Task.Run(Sub() installResult = InstallNow(sd, customizationToInstall, extractFolder))
                                       Await RestoreIfNeeded(sd)
                                   End Function
                Dim action = New AsyncWaitWindowAction(installAsync, vm, New ThreadDispatcher(Engine.Instance.MainThreadDispatcher))
                Dim installWindow As AsyncWaitWindow = New AsyncWaitWindow(vm, action, Engine.Instance)
                installWindow.ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
                Return installResult
            Catch
                Return InstallStatus.CopyFailed
            Finally
                CustomizationLogger.Log("Install End", customizationToInstall.UIName, customizationToInstall.User, customizationToInstall.ExportDate, extractFolder)
            End Try
        End Function

        Private Shared Function InstallNow(display As IStatusDisplay, customizationToInstall As Customization, extractFolder As String) As InstallStatus
            Try
                ' Cleared first so that a return or failure before the backup completes never
                ' restores a path left over from an earlier call.
                _configBackupPath = Nothing
                Log.Info("[ConfigUpdate] Check access rights on customization folder")
                ' A read-only customization folder stops the install before any backup is made, so
                ' no rollback follows.
                If CustomizationInstaller.CheckIfReadOnly() Then Return InstallStatus.LockedFile
                If Not Directory.Exists(Common.Config.FileSystem.Config(True)) Then Directory.CreateDirectory(Common.Config.FileSystem.Config(True))
                Log.Info("[ConfigUpdate] Creating backup of existing customization files")
                display.Details = Messages.Instance.CustomizationExchange.InstallWait.BackUpExisting
                _configBackupPath = CustomizationRestorer.BackUpExistingCustomization()
                display.Details = Messages.Instance.CustomizationExchange.InstallWait.CopyNewFiles
                CustomizationInstaller.Install(customizationToInstall, extractFolder)
                ' Clearing the path marks success. If Install throws, the path stays set and
                ' RestoreIfNeeded restores the backup.
                _configBackupPath = Nothing
                Return InstallStatus.Success
            Catch e As Exception
                Log.Error("Install failed", e)
                Return InstallStatus.CopyFailed
            End Try
        End Function

        Private Shared Async Function RestoreIfNeeded(sd As IStatusDisplay) As Task
            If NeedToRestoreConfig() Then
                Log.Error("[ConfigUpdate] Install failed or canceled, restoring initial customization")
                sd.Title = Messages.Instance.CustomizationExchange.InstallWait.RestoreTitle
                sd.Details = Messages.Instance.CustomizationExchange.InstallWait.RestoreCopyfiles
                ' Leaves the restore message on screen for a second before the files are copied
                ' back.
                Await Task.Delay(1000)
                CustomizationRestorer.RestoreConfig(_configBackupPath)
            End If
        End Function

        Private Shared Function NeedToRestoreConfig() As Boolean
            Return Not (_configBackupPath Is Nothing)
        End Function

    End Class

End Namespace
