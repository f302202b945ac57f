' Installs a downloaded update in two steps: it unpacks the archive, and later it switches to the
' new binaries when conditions allow. RunOnDownloadOver starts an async path that is not awaited.
' That path checks which app holds the processing folder and, if the current app should handle it,
' unpacks on a worker thread. ForceInstall runs the same unpack synchronously after waiting for
' any running unpack. Both paths share the IsUnpacking flag so that unpacks do not overlap.
' TrySwitchBinaries is called separately and returns DoNotUpdate while the file system isn't
' ready, while several apps from this install run, or while the updater process runs.
Imports LorviLin.Common
Imports LorviLin.Common.Bits
Imports LorviLin.Common.AutoUpdate
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging

Namespace Tools.AutoUpdate

    Public Class UpdateInstaller

        Private ReadOnly Property UpdateFilesystem As UpdateFileSystem

        Public Property IsUnpacking As Boolean

        Public Sub New(folders As Folders)
            UpdateFilesystem = New UpdateFileSystem(folders)
        End Sub

        Public Sub RunOnDownloadOver(job As IDownloadJob)
            ' The task goes to FireAndForget instead of being awaited, so this call returns
            ' without waiting for unpacking.
            Call RunOnDownloadOverAsync(job).FireAndForget()
        End Sub

        Private Sub OnDownloadOver(localFileName As String)
            Call DoLog($"Started {NameOf(OnDownloadOver)}")
            Try
                UpdateFilesystem.UnpackAndDelete(localFileName)
                Call DoLog($"Finished Unpacking")
            Catch ex As Exception
                Call DoLog($"AutoUpdate job completed but installation failed", ex)
                ' The exception is rethrown after logging. Unpack's empty Catch swallows it on the
                ' async path, while ForceInstall lets it reach its caller.
                Throw
            End Try
            Call DoLog($"Finished {NameOf(OnDownloadOver)}")
        End Sub

        Friend Function TrySwitchBinaries() As SwitchResult
            Try
                If Not UpdateFilesystem.IsReadyToFinish Then
                    Call DoLog("File system is not ready to finish, exit")
                    Return SwitchResult.DoNotUpdate
                End If

                ' A count of exactly 1 still allows the switch. Two or more apps started from this
                ' install block it.
                If Processes.OfficeProcesses.CountLorviLinAppsStartedFromCurrentInstall() > 1 Then
                    Call DoLog("More than one office app, exit")
                    Return SwitchResult.DoNotUpdate
                End If

                If UpdaterIsRunning() Then
                    Call DoLog("Updater is running, exit")
                    LorviLin.Stats.Tracking.StatsTracker.TrackTechnicalStat("BackupLorviLinUpdater_Running")
                    Return SwitchResult.DoNotUpdate
                End If

                Dim result = UpdateFilesystem.SwitchBinaries()
                ' A False result falls through to the failure stat below, the same as any
                ' exception caught here.
                If result Then
                    Call DoLog("Moved Binaries, Update complete")
                    Return SwitchResult.Success
                End If
            Catch ex As Exception
                Call DoLog($"{NameOf(TrySwitchBinaries)} failed", ex)
            End Try
            LorviLin.Stats.Tracking.StatsTracker.TrackTechnicalStat("AutoUpdate_CouldNot_SwitchBinaries")
            Return SwitchResult.Failure
        End Function

        Private Shared Function UpdaterIsRunning() As Boolean
            Return Process.GetProcessesByName(Common.Config.FileSystem.UpdaterFileName).Length > 0
        End Function

        Private Shared Sub DoLog(message As String, Optional ex As Exception = Nothing)
            Dim formattedMessage = $"[AutoUpdate] {NameOf(UpdateInstaller)}: {message}"
            If ex IsNot Nothing Then
                Call Logging.Log.Error(formattedMessage, ex)
            Else
                Call Logging.Log.Info(formattedMessage)
            End If
        End Sub

        Public Sub ForceInstall(filePath As String)

            ' Polls once a second until the running unpack clears the flag, then sets it for this
            ' unpack.
            While IsUnpacking
                Threading.Thread.Sleep(1000)
            End While

            Try
                IsUnpacking = True
                OnDownloadOver(filePath)
            Finally
                ' The Finally block clears the flag even when OnDownloadOver rethrows, so later
                ' unpacks are not blocked.
                IsUnpacking = False
            End Try

        End Sub

        Private Async Function RunOnDownloadOverAsync(job As IDownloadJob) As Task

            DoLog($"Entered {NameOf(RunOnDownloadOver)} for job {job.RemoteFileName}")

            Dim processingSubFolder As String = IO.Path.GetDirectoryName(job.LocalFileName)
            Dim lockingApp = AutoUpdateConcurrencyHelper.GetLockingApp(processingSubFolder, Sub(x) DoLog(x))

            ' Only the app chosen from the folder's lock holder goes on to unpack; every other app
            ' returns here.
            If (Not CommonTools.CurrentAppShouldHandleJobTransferredEvents(lockingApp)) Then
                DoLog($"Current app shouldn't handle job transferred events")
                Return
            End If

            Await Unpack(job.LocalFileName)

        End Function

        Private Async Function Unpack(localFileName As String) As Task
            ' Unlike ForceInstall, which waits, this path throws at once if an unpack is already
            ' running.
            If IsUnpacking Then Throw New InvalidOperationException("[AutoUpdate] Shouldn't happen : it should be impossible to launch a second job before the first is entirely processed anyway")

            Try
                IsUnpacking = True
                Await System.Threading.Tasks.Task.Run(Sub() Call OnDownloadOver(localFileName))
            Catch
            Finally
                IsUnpacking = False
            End Try
        End Function

    End Class

End Namespace
