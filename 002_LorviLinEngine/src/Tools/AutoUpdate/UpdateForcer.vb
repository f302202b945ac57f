' Forces an update to install, either directly through ForceUpdate or through
' TryForceUpdateByClosingOtherApps after the user agrees. ForceUpdate cancels any running download
' job and asks UpdatePreparer for the newest web update, even one no newer than the current
' version. It rejects deactivated or zero-version results, downloads "<version>.zip" into the
' download folder and hands the file to UpdateInstaller. The interactive path records the check
' time, picks a candidate, lets UpdateInteractiveChecker confirm it with the user, then passes the
' update and this instance to UpdateForcerMonitor. Both entry points turn unexpected exceptions
' into a user-facing message; UserDialogException alone propagates.
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

Namespace Tools.AutoUpdate
Public Class UpdateForcer
    Inherits UpdaterBase
    Implements IUpdateForcer

    Public Sub New(ByVal updaterKernel As UpdaterKernel)
        MyBase.New(updaterKernel)
    End Sub

    Public Function ForceUpdate() As String Implements IUpdateForcer.ForceUpdate
        Try
            ' The returned string is the message shown to the user, in both the success and the
            ' failure cases.
            Return ForceUpdateOrThrow()
        Catch ex As Exception
            Log.Error("ForceUpdate", ex)
            Return Messages.Instance.AutoUpdate.SomethingWentWrong
        End Try
    End Function

    Private Function ForceUpdateOrThrow() As String
        Log.Info($"Entered {NameOf(ForceUpdateOrThrow)}")
        ' Stops any running download job before starting a new download of the chosen version.
        KillExistingBitsJobs()

        Log.Info("Determining which update to download")
        Dim availableUpdate = UpdatePreparer.GetUpdateToDownload(evenIfOlderOrSameVersion:=True, webOnly:=True)
        If availableUpdate Is Nothing Then
            Return Messages.Instance.AutoUpdate.SomethingWentWrong
        End If

        ' An update that is not a WebUpdate throws InvalidCastException here, which ForceUpdate
        ' turns into the generic failure message.
        Dim update = DirectCast(availableUpdate, WebUpdate.WebUpdate)
        If update.RestrictionInformations.UpdateRestriction = UpdateRestriction.Deactivated Then
            Return String.Format(Messages.Instance.AutoUpdate.Deactivated, Config.ClientSettings.ClientSettingsHelper.GetClientCode())
        End If

        If update.Version = New Version(0, 0, 0, 0) Then
            Log.Error("No suitable version available for this account on this channel")
            Log.Error("(this may happen for instance if your most recent certificate is 17F5438CA47549AE75935C776A23493142344089)")
            Return Messages.Instance.AutoUpdate.UnableToRetrieveUpdates
        End If

        ' Passing Nothing as the status display is allowed; SetStatusDisplayDetails skips the
        ' update.
        DownloadAndForceInstallOf(availableUpdate, Nothing)

        Return Messages.Instance.AutoUpdate.UpdateSuccessful
    End Function

    Public Sub DownloadAndForceInstallOf(ByVal version As IUpdate, ByVal statusDisplay As IStatusDisplay) Implements IUpdateForcer.DownloadAndForceInstallOf
        Log.Info($"Starting to download version {version.Version}")
        Dim filePath = DownloadAndGetFilePath(version)

        ForceInstall(filePath, statusDisplay)
    End Sub

    Private Function DownloadAndGetFilePath(ByVal version As IUpdate) As String
        Dim filePath = DetermineFilePath(version)

        Dim wc As New WebDownloading()
        ' The update file's FullName is used as the download URI.
        wc.DownloadFile(New Uri(version.UpdateFile.FullName), filePath)

        Return filePath
    End Function

    Private Function DetermineFilePath(ByVal version As IUpdate) As String
        Dim folder = DirectCast(Folders, Common.AutoUpdate.AutoUpdateFolders).Download.FullName
        Dim fileName = $"{version.Version}.zip"
        ' The folder must exist before the download writes into it.
        Common.Config.FileSystem.EnsureFolderIsCreated(folder)
        Return PathHelper.Combine(folder, fileName)
    End Function

    Private Sub ForceInstall(ByVal filePath As String, ByVal statusDisplay As IStatusDisplay)
        SetStatusDisplayDetails(statusDisplay, Messages.Instance.AutoUpdate.Installing)
        ForceInstall(filePath)
    End Sub

    Public Sub ForceInstall(ByVal filePath As String)
        UpdateInstaller.ForceInstall(filePath)
    End Sub

    Private Sub SetStatusDisplayDetails(ByRef statusDisplay As IStatusDisplay, ByVal details As String)
        ' Lets callers without a status window, such as ForceUpdate, use the same install path.
        If statusDisplay Is Nothing Then
            Return
        End If
        statusDisplay.Details = details
    End Sub

    Public Sub TryForceUpdateByClosingOtherApps() Implements IUpdateForcer.TryForceUpdateByClosingOtherApps
        Try
            ForceUpdateByClosingOtherApps()
        Catch ex As UserDialogException
            ' User dialog exceptions propagate to the caller unchanged instead of being reported
            ' as a generic failure.
            Throw
        Catch ex As Exception
            Log.Error(NameOf(TryForceUpdateByClosingOtherApps), ex)
            UpdateErrorNotifier.Notify(Messages.Instance.AutoUpdate.SomethingWentWrong)
        End Try
    End Sub

    Private Sub ForceUpdateByClosingOtherApps()
        KillExistingBitsJobs()
        Log.Info("Determining which update to download")
        UpdatePreparer.SetDateOfLastCheckForBinaryUpdates(DateTime.Now)
        ' Outside tests only web finders are asked; under tests, local network finders take part
        ' as well.
        Dim update = UpdatePreparer.GetUpdateCandidate(webOnly:=Not Common.Config.EnvironmentDetector.IsRunningFromTests)
        Dim interractiveChecker = New UpdateInteractiveChecker(update)
        ' The checker has already informed the user or recorded the refusal, so a plain return is
        ' enough here.
        If Not interractiveChecker.UpdateIsPossible() Then
            Return
        End If

        Dim updateForcerMonitor = New UpdateForcerMonitor(update, Me)
        updateForcerMonitor.ForceUpdateByClosingOtherApps()
    End Sub
End Class
End Namespace
