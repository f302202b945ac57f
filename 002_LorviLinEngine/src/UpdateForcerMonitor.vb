' Runs a forced update inside a wait window. ForceUpdateByClosingOtherApps opens the window, which
' hands the status display and a main-thread dispatcher to TryForceUpdateByClosingOtherAppsAsync.
' The steps run in a fixed order: download and install on a pool thread, end the other Office
' apps, wait, switch binaries, then end the current app. Each step wraps its exceptions in
' AutoUpdateException with a message for that step. The try method logs these and notifies the
' user through the dispatcher.
Option Explicit On
Option Strict On


Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.Async

Public Class UpdateForcerMonitor
    Private ReadOnly _updateToDownload As Tools.AutoUpdate.IUpdate
    Private ReadOnly _updater As IUpdateForcer

    Public Sub New(updateToDownload As Tools.AutoUpdate.IUpdate, updater As IUpdateForcer)
        _updateToDownload = updateToDownload
        _updater = updater
    End Sub

    ''' <summary>
    ''' Records the stats action before the window opens. Errors that
    ''' TryForceUpdateByClosingOtherAppsAsync lets through go to the default error window.
    ''' </summary>
    Public Sub ForceUpdateByClosingOtherApps()
        StatsTracker.TrackSingleAction(LorviLinActions.ForceAutoUpdate)
        Dim vm = New WaitWindow.AsyncWaitWindowViewModel(Messages.Instance.AutoUpdate.ForceUpdate, "")
        Dim dispatcher = New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
        Dim asyncWindow = New WaitWindow.AsyncWaitWindow(vm,
                                                        New WaitWindow.AsyncWaitWindowAction(
                                                            AddressOf TryForceUpdateByClosingOtherAppsAsync, vm,
                                                            dispatcher), Engine.Instance)
        asyncWindow.ShowTransitoryDialog(WaitWindow.ErrorHandling.UseDefaultErrorWindow)
    End Sub

    ''' <summary>
    ''' Runs the action on the calling thread. Any exception is rethrown as AutoUpdateException,
    ''' with the original as InnerException, which the handler below reads without a check.
    ''' </summary>
    Private Shared Sub RunAndEncapsulateException(action As Action, errorMessage As String)
        Try
            action()
        Catch ex As Exception
            Throw New Tools.AutoUpdate.AutoUpdateException(errorMessage, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only AutoUpdateException is caught here. Its message is joined to the inner message, e.g.
    ''' step text "X" and inner "Y" give "X: Y". The notifier is sent through the dispatcher so it
    ''' runs on the thread that the dispatcher wraps.
    ''' </summary>
    Private Async Function TryForceUpdateByClosingOtherAppsAsync(
            statusDisplay As WaitWindow.IStatusDisplay,
            dispatcher As IThreadDispatcher) As Threading.Tasks.Task
        Try
            Await ForceUpdateByClosingOtherAppsAsync(statusDisplay)
        Catch ex As Tools.AutoUpdate.AutoUpdateException
            Dim msg = $"{ex.Message}: {ex.InnerException.Message}"
            Log.Error(msg, ex.InnerException)
            dispatcher.Dispatch(Sub() Tools.AutoUpdate.UpdateErrorNotifier.Notify(msg))
        End Try
    End Function

    Private Async Function ForceUpdateByClosingOtherAppsAsync(statusDisplay As WaitWindow.IStatusDisplay) As Threading.Tasks.Task
        statusDisplay.Details = Messages.Instance.AutoUpdate.Downloading
        Log.Info($"Downloading and installing version {_updateToDownload.Version}")
        Dim errorMsg = String.Format(Messages.Instance.AutoUpdate.FailedToDownloadAndInstall,
                                     _updateToDownload.Version)
        ' The wrapping happens inside the Task.Run, so the awaited task faults with
        ' AutoUpdateException when the download or install fails.
        Await Task.Run(Sub() RunAndEncapsulateException(Sub() _updater.DownloadAndForceInstallOf(_updateToDownload, statusDisplay), errorMsg))

        statusDisplay.Details = Messages.Instance.AutoUpdate.ClosingApplicationsPleaseRestart
        Log.Info("Quitting all other Office apps")
        ' EndAll takes False here and True in the final step; the log lines pair these with other
        ' apps and the current app.
        RunAndEncapsulateException(Sub() Tools.OfficeAppEnder.EndAll(False), Messages.Instance.AutoUpdate.FailedToKillOfficeApplications)
        ' Waits DelayAfterKillingOtherApps (3000 ms) before the binaries are switched.
        Await Task.Delay(DelayAfterKillingOtherApps)
        Log.Info("Switching binaries")
        RunAndEncapsulateException(Sub() _updater.SaferSwitchBinaries(), Messages.Instance.AutoUpdate.FailedToSwitchBinaries)
        Log.Info("Quitting current Office app")
        ' Final step, so a failure in any earlier step stops the sequence before the current app
        ' is ended.
        RunAndEncapsulateException(Sub() Tools.OfficeAppEnder.EndAll(True), Messages.Instance.AutoUpdate.FailedToKillOfficeApplications)
    End Function

    ''' <summary>
    ''' Milliseconds, as passed to Task.Delay.
    ''' </summary>
    Private Const DelayAfterKillingOtherApps = 3000
End Class
