' Publishes a customization as a packed file in the configured repository while a wait window
' shows progress. Export builds the window around ExportAsync. ExportAsync runs an optional prior
' check, validates the target path, saves and packs the customization into a temporary file, then
' hands that file to the subclass's CopyAsync. The outcome and any exception are kept in fields,
' and Export passes them to the end callback once the dialog returns.
Imports System.IO
Imports System.Threading
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.BackendControllers
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Stats.Tracking

Namespace Config.UpdateSystem.Controllers.UIControllers

    Public MustInherit Class CustomizationExporterBase

        Protected ReadOnly Customization As Customization
        Private ReadOnly _customizationPacker As CustomizationPacker
        Private ReadOnly _configFolder As DirectoryInfo
        Friend ReadOnly Canceled As Boolean
        ''' <summary>
        ''' ExportAsync sets this outcome on every exit path, including both catch blocks, and
        ''' Export reads it for the end callback.
        ''' </summary>
        Private _result As OperationStatus
        Friend Exception As Exception


        ''' <summary>
        ''' A publication path longer than this many characters stops the export with PathTooLong
        ''' before anything is written.
        ''' </summary>
        Private Const FullPathMaxLength = 259

        ''' <summary>
        ''' Kept between Export and ExportAsync, because ExportAsync receives only the status
        ''' display and the dispatcher.
        ''' </summary>
        Private _priorActionCallback As Func(Of IStatusDisplay, Boolean)

        Public Sub New(customization As Customization, configFolder As DirectoryInfo)
            Me.Customization = customization
            _configFolder = configFolder
            _customizationPacker = New CustomizationPacker(customization, _configFolder)
            Canceled = False
        End Sub

        ''' <summary>
        ''' The end callback gets the canceled flag, status and exception as they stand when
        ''' ShowTransitoryDialog returns. A null endCallback is skipped.
        ''' </summary>
        Friend Sub Export(priorActionCallback As Func(Of IStatusDisplay, Boolean), endCallback As Action(Of Boolean, OperationStatus, Exception))
            StatsTracker.TrackSingleAction(LorviLinActions.CustomizationExport)
            _priorActionCallback = priorActionCallback
            Dim vm = New AsyncWaitWindowViewModel(Messages.Instance.CustomizationExchange.PublishMyChanges, Nothing)
            Dim action = New AsyncWaitWindowAction(AddressOf ExportAsync, vm, New ThreadDispatcher(Engine.Instance.MainThreadDispatcher))
            Dim installWindow As AsyncWaitWindow = New AsyncWaitWindow(vm, action, Engine.Instance)
            installWindow.ShowTransitoryDialog(ErrorHandling.UseDefaultErrorWindow)
            endCallback?.Invoke(Canceled, _result, Exception)
        End Sub

        ''' <summary>
        ''' Subclasses decide how the packed temporary file at source reaches destination.
        ''' ExportAsync catches any exception from this and turns it into OpError, or into Aborted
        ''' for a thread abort.
        ''' </summary>
        Protected MustOverride Function CopyAsync(source As String, destination As String) As Task

        Protected Overridable Function GetRemotePath() As String
            Dim repository = AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
            ' The name joins user, name and export date with underscores. The sortable "s" format
            ' contains colons, which are replaced by dashes, so a time of 10:30:00 becomes
            ' 10-30-00 in the name.
            Dim ufnName = String.Join("_", Customization.User, Customization.Name, Customization.ExportDate.ToString("s").Replace(":", "-")) + ".LorviLin"
            Return PathHelper.Combine(repository, ufnName)
        End Function

        Private Async Function ExportAsync(statusDisplay As IStatusDisplay, dispatcher As IThreadDispatcher) As Task
            Try
                Log.Info("[ConfigUpdate] Entering Export...")

                ' A prior callback that returns False ends the export as OpError before any file
                ' is touched.
                If _priorActionCallback IsNot Nothing Then
                    Dim shouldContinue = _priorActionCallback(statusDisplay)
                    If Not shouldContinue Then
                        _result = OperationStatus.OpError
                        Exit Function
                    End If
                End If

                Dim publicationUfnPath = GetRemotePath()
                ' This check runs before saving or packing, so an overlong target leaves the
                ' config folder unchanged. For example, a 260-character path fails and a
                ' 259-character path passes.
                If publicationUfnPath.Length > FullPathMaxLength Then
                    _result = OperationStatus.PathTooLong
                    Exit Function
                End If
                Log.Info("[ConfigUpdate] Export : path created")
                ' The customization is cleaned and saved into the same folder the packer was built
                ' with, so the save has to come before packing.
                Customization.TryClean()
                Customization.Save(_configFolder)
                Log.Info("[ConfigUpdate] Export : xml created")

                Log.Info("[ConfigUpdate] Export : packing")

                statusDisplay.Details = Messages.Instance.CustomizationExchange.Compressing
                ' The package is built in a temporary file first, so the copy to the repository
                ' starts from a finished package.
                Dim tmpUfn = Common.Config.FileSystem.CreateTempFileInfo("", False).FullName
                _customizationPacker.PackConfig(tmpUfn)

                If Canceled Then
                    _result = OperationStatus.Aborted
                    Exit Function
                End If

                statusDisplay.Details = Messages.Instance.CustomizationExchange.Publishing
                Log.Info("[ConfigUpdate] Export : copying")
                Await CopyAsync(tmpUfn, publicationUfnPath)
                _result = OperationStatus.Success
                statusDisplay.Details = Messages.Instance.CustomizationExchange.PublishSuccessful
                ' Keeps the success message visible for two seconds before the action completes.
                Await Task.Delay(2000)
            Catch e As ThreadAbortException
                Log.Info("[ConfigUpdate] Export aborted because copy failed", e)
                _result = OperationStatus.Aborted
                Exception = e
            Catch e As Exception
                Log.Fatal("[ConfigUpdate] Exporting new customization failed", e)
                _result = OperationStatus.OpError
                Exception = e
            End Try
        End Function

    End Class
End Namespace
