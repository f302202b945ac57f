' Exports a named tombstone database to its folder in the library while a modal wait form shows
' progress, and blocks the caller until the work reports back. ExportTombstonesDatabase calls
' ExportDatabase, which has ThreadWaitForm run TryExportTombstonesDatabase with a parameter array
' in a fixed order. The worker resolves the target folder, asks for confirmation if needed,
' collects the library root paths and calls the content provider service. It then signals the end,
' and the end callback copies the cancel and success flags back before releasing the caller.
Imports Ninject
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language
Imports LorviLin.Common.UserDialog
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.UI

Namespace PowerpointToolbox.Tombstone.SQLiteImportExport
Public Class Export
    Public Shared Function ExportTombstonesDatabase(databaseName As String, hasUserConfirmed As Boolean) As OperationResult
        Dim userCanceled As Boolean
        Dim success As Boolean
        ' Starts unsignaled, so WaitOne below keeps the caller blocked until the wait form's end
        ' callback sets it.
        Dim waitHandle = New Threading.ManualResetEvent(initialState:=False)
        ' The lambda writes the captured locals before calling Set, so the values read after
        ' WaitOne are the final ones.
        ExportDatabase(databaseName, hasUserConfirmed, Sub(userCanceled1, success1, ex) 'Callback of the thread, for some reason AddressOf does not work
            userCanceled = userCanceled1
            success = success1
            waitHandle.Set()
        End Sub)

        waitHandle.WaitOne()

        ' Cancellation is checked first, so a canceled run returns Canceled whatever success
        ' holds. The service is also asked to clean up the partial export.
        If userCanceled Then
            TombstoneServiceProvider.Instance.ContentProviderService.CleanCanceledDatabaseExport(databaseName)
            Return OperationResult.Canceled
        Else
            If success Then
                Return OperationResult.Success
            Else
                Return OperationResult.Failure
            End If
        End If
    End Function

    Private Shared Sub ExportDatabase(databaseName As String, hasUserConfirmed As Boolean, endCallBack As ThreadWaitForm.EndThreadDelegate)
        Using waitForm = ThreadWaitForm.CreateInstance(AddressOf TryExportTombstonesDatabase)
            ' The array order (name, form, confirmation flag) must match the DirectCast indices in
            ' TryExportTombstonesDatabase.
            waitForm.ShowModal(endCallBack, New Object() {databaseName, waitForm, hasUserConfirmed}, 0, 1000, Nothing, 1000)
        End Using
    End Sub

    ''' <summary>
    ''' Every exception here is logged and reported through SignalThreadEnd(False, ex). This
    ''' includes the plain exceptions thrown on purpose when the folder is missing or the user
    ''' declines, so those cases end as Failure.
    ''' </summary>
    Private Shared Sub TryExportTombstonesDatabase(params As Object())
        Try
            Dim databaseName = DirectCast(params(0), String)
            Dim waitForm = DirectCast(params(1), ICancellable)
            Dim hasUserConfirmed = DirectCast(params(2), Boolean)

            ThreadWaitForm.SetTitle(Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportWaitFormTitle)
            ThreadWaitForm.SetLabel(Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportWaitFormContent)

            Dim remoteFolderPath = GetRemoteFolderPath(databaseName)

            ' Shows the warning over the wait form's window, then throws to abort the export.
            AssertRemoteFolderPathIsNotNull(remoteFolderPath.FullName, databaseName, waitForm.Window)

            ' Callers that already confirmed skip the dialog.
            If Not hasUserConfirmed Then
                AskUserConfirmation(remoteFolderPath.FullName, databaseName, waitForm.Window)
            End If

            Dim libraryRootsController = NinjectKernel.Get(Of ILibraryRootsController)()
            ' Only the root paths are passed on; the Select runs lazily when the service
            ' enumerates it.
            Dim folders = libraryRootsController.GetLibraryRoots().Select(Function(libRoot) libRoot.Path)

            ' The wait form is passed as ICancellable so the export can observe a cancel request.
            TombstoneServiceProvider.Instance.ContentProviderService.ExportDatabase(databaseName, remoteFolderPath, folders, waitForm)
            ThreadWaitForm.SignalThreadEnd(True, Nothing)
        Catch ex As Exception
            Log.Fatal("Error while exporting tombstone database", ex)
            ThreadWaitForm.SignalThreadEnd(False, ex)
        End Try
    End Sub

    Private Shared Function GetRemoteFolderPath(databaseName As String) As IFolder
        ' Single throws if no database, or more than one, has this name; the worker's Catch turns
        ' that into Failure.
        Dim db = TombstoneServiceProvider.Instance.AvailableDatabases.Single(Function(p) p.Name = databaseName)
        Return db.ParentFolderInLibrary
    End Function

    Private Shared Sub AssertRemoteFolderPathIsNotNull(remoteFolderPath As String, databaseName As String, parentWIndow As IWin32Window)
        If remoteFolderPath Is Nothing Then
            ShowMessageBox(parentWIndow, String.Format(Messages.Instance.Tombstone.RemoteDatabaseNotFound, databaseName), Messages.Instance.Common.TitleError, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Throw New Exception()
        End If
    End Sub


    Private Shared Sub AskUserConfirmation(remoteFolderPath As String, databaseName As String, parentWindow As IWin32Window)
        Dim content = Messages.PowerPoint.Tombstone.ImportExport.DatabaseExportConfirmation & remoteFolderPath
        Dim title = String.Format(Messages.Instance.Tombstone.DatabaseExportTitle, databaseName)
        Dim result = ShowMessageBox(parentWindow, content, title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        ' Any answer other than OK, including closing the dialog, aborts by throwing.
        If result <> DialogResult.OK Then
            Throw New Exception()
        End If
    End Sub

End Class
End Namespace
