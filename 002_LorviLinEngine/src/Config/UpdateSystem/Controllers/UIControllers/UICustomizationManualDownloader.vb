' Downloads a chosen customization from the configured repository and installs it, running as a
' fire-and-forget task whose failures open an error window. Requirements are checked first.
' Repositories on http/https or Google Drive file stream are downloaded to a local folder first,
' behind a wait window that offers a cancel action after ten seconds. Ongoing updates are then
' aborted and reset, and the customization file is copied into the download folder. Finally, it is
' unpacked through the shared unpacker manager.
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Tools.UI.Validation.Requirements
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Error
Imports LorviLin.Engine.Config
Imports LorviLin.Common.Language

Namespace Config.UpdateSystem.Controllers.UIControllers

    Public Class UICustomizationManualDownloader

        Private ReadOnly _customization As Customization
        ''' <summary>
        ''' Set by the wait window's cancel action and read by both the wait-form lambda and the
        ''' cancellation polling loop. Because it is never reset, each instance serves a single
        ''' download.
        ''' </summary>
        Private _isCanceled As Boolean = False
        Private ReadOnly _requirementsSequence As RequirementsSequence


        Public Sub New(customization As Customization, requirementsSequence As RequirementsSequence)
            _customization = customization
            _requirementsSequence = requirementsSequence
        End Sub

        Friend Sub LaunchDownloadAndInstall()
            ' HandleError is passed as the failure handler for the unawaited task. Exceptions from
            ' any step, including CopyAndUnpack, end in an error window and a fatal log entry.
            DownloadAndInstallAsync().FireAndForget(AddressOf HandleError)
        End Sub

        Private Sub CopyAndUnpack(remoteCustomizationRepository As String)
            ' The repository is either the configured path or the local download folder when a
            ' download was needed first.
            Dim customizationFilePath As String = System.IO.Path.Combine(remoteCustomizationRepository, _customization.FileName)
            Dim intermediateFilePath As String = IO.Path.Combine(Global.LorviLin.Common.Config.FileSystem.GetOrCreateDownload.FullName, $"1{".LorviLin"}")
            Dim customizationFile As New IO.FileInfo(customizationFilePath)

            ' The unpacker works on this copy in the download folder, under a fixed file name, not
            ' on the repository file.
            customizationFile.CopyTo(intermediateFilePath)
            customizationFilePath = intermediateFilePath

            Dim backgroundUnpacker As New FileBackgroundUnpacker(customizationFilePath)

            '! Launching file unpacking and replacing
            UICustomizationRefresher.UnpackerManager.Start(backgroundUnpacker)
        End Sub

        Private Sub HandleError(ex As Exception)
            DisplayDownloadErrorWindow()
            Log.Fatal("LaunchDownloadAndInstall", ex)
        End Sub

        Private Shared Sub DisplayDownloadErrorWindow()
            Dim errorWindow As New ErrorWindow(Messages.Instance.CustomizationExchange.DownloadFailure, "")
            errorWindow.SaferShowDialogWithOwner()
        End Sub

        ''' <summary>
        ''' Returns True only when the download task completed and the user did not cancel.
        ''' isDownloaded is written inside the wait-window action and read after
        ''' ShowTransitoryDialog returns.
        ''' </summary>
        Private Function DownloadLocallyAndDisplayWaitForm(isSharePoint As Boolean) As Boolean
            Dim isDownloaded As Boolean

            Dim viewModel As New WaitWindow.AsyncWaitWindowViewModel(Messages.Instance.CustomizationExchange.DownloadingTitle & _customization.Name, Nothing)
            Dim toDo = Async Function(display As WaitWindow.IStatusDisplay, dispatcher As IThreadDispatcher) As Task
                           Try
                               Dim downloadTask As Task = TempDownloadTask(isSharePoint, display)
                               Await downloadTask
                               isDownloaded = downloadTask.Status = TaskStatus.RanToCompletion AndAlso Not _isCanceled
                               ' When the download neither succeeds nor is canceled, including
                               ' when it throws, control falls through and the download error
                               ' window is shown.
                               If isDownloaded OrElse _isCanceled Then
                                   Return
                               End If
                           Catch
                           End Try
                           DisplayDownloadErrorWindow()
                       End Function
            Dim threadDispatcher As New ThreadDispatcher(Engine.Instance.MainThreadDispatcher)
            Dim waitWindowAction As New WaitWindow.AsyncWaitWindowAction(toDo, viewModel, threadDispatcher)
            Dim waitWindow As New WaitWindow.AsyncWaitWindow(viewModel, waitWindowAction, Engine.Instance)
            waitWindow.ShowTransitoryDialog(Global.LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow.ErrorHandling.UseDefaultErrorWindow)
            Return isDownloaded
        End Function

        <DebuggerStepThrough>
        Private Async Function DownloadAndInstallAsync() As Task
            Dim requirement As IRequirement = _requirementsSequence.GetFirstFailingRequirement()
            If requirement IsNot Nothing Then
                requirement.FailedCallback()
            Else
                Dim repository As String = AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
                Dim isGoogleDrive As Boolean = CommonTools.IsGoogleDriveFileStreamPath(repository)
                Dim isHttpOrHttps As Boolean = PathHelper.IsHttpOrHttps(repository)

                ' Remote paths are copied locally first. Only http/https counts as SharePoint, so
                ' a Google Drive path is downloaded with isSharePoint set to False.
                If isHttpOrHttps OrElse isGoogleDrive Then
                    If DownloadLocallyAndDisplayWaitForm(isHttpOrHttps) Then
                        repository = TempCustomizationDownloader.DownloadFolderPath
                    Else
                        ' A failed or canceled download ends here without touching ongoing
                        ' updates. The wait form has already shown the error window when the
                        ' download was not canceled.
                        Return
                    End If
                End If
                ' ContinueWith runs CopyAndUnpack once the abort-and-reset task finishes, so
                ' unpacking never overlaps it. Awaiting the continuation lets CopyAndUnpack's
                ' exceptions reach HandleError.
                Await Task.Run(Sub()
                                   UICustomizationRefresher.TryAbortAndResetAllOngoingUpdate("manual installation")
                               End Sub).ContinueWith(Sub() CopyAndUnpack(repository))
            End If
        End Function

        <DebuggerStepThrough>
        Private Async Function TempDownloadTask(isSharepoint As Boolean, sd As WaitWindow.IStatusDisplay) As Task
            ' The download runs on the thread pool and races the cancellation task. This method
            ' completes as soon as either one finishes.
            Dim downloadTask As Task = Task.Run(Sub() TempCustomizationDownloader.DownloadLocally(_customization, isSharepoint))
            Dim cancellationTask As Task = CancellationTaskAsync(sd)
            Await Task.WhenAny({downloadTask, cancellationTask})
        End Function

        <DebuggerStepThrough>
        Private Async Function CancellationTaskAsync(sd As WaitWindow.IStatusDisplay) As Task
            ' The cancel option appears only after 10,000 ms, which is ten seconds. The loop then
            ' polls every 100 ms until the cancel action sets _isCanceled.
            Await Task.Delay(10000)
            sd.OfferAlternateAction(Sub() _isCanceled = True, Messages.Instance.Common.Cancel, Messages.Instance.CustomizationExchange.DownloadWaitWindowCancelMessage, True)
            While Not _isCanceled
                Await Task.Delay(100)
            End While
        End Function

    End Class


End Namespace
