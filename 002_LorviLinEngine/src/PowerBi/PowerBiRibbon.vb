' Lazily builds and owns the Power BI import window and the update pane, and routes ribbon clicks
' to them through one shared instance. Each public entry point that opens a window runs its work
' through HandleChromiumErrorFor. On any failure, that method disposes the shared instance so the
' next click rebuilds everything, then shows a dialog or forwards the error. The update pane's
' controller calls back into the import window controller for authentication and go-to-source
' notifications. Windows and controllers are created only on first use.
Imports System.Runtime.CompilerServices
Imports ExcelNumberFormat
Imports Microsoft.Office.Interop.PowerPoint
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Language.UiMessages
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Jsto
Imports LorviLin.Engine.Jsto.Exceptions
Imports LorviLin.Engine.Jsto.Wpf
Imports LorviLin.Engine.PowerBi.Controller
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.PowerBi.Service.Import
Imports LorviLin.Engine.PowerBiV2
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.[Error]
Imports LorviLin.Stats.Tracking


Namespace PowerBi
    Public Class PowerBiRibbon
        Implements IPowerBiRibbon
        Implements IDisposable

        ''' <summary>
        ''' This is not ReadOnly because DisposeRibbon swaps in a new Lazy. Instance then yields a
        ''' fresh ribbon after a dispose.
        ''' </summary>
        Private Shared _lazyInstance As New Lazy(Of PowerBiRibbon)(Function() New PowerBiRibbon())

        Public Shared ReadOnly Property Instance As PowerBiRibbon
            Get
                Return _lazyInstance.Value
            End Get
        End Property

        ''' <summary>
        ''' Created along with each ribbon, unlike the lazy members. It supplies the import window
        ''' controller.
        ''' </summary>
        Private ReadOnly _importModule As IKernel = New StandardKernel(New ImportModule())

        ''' <summary>
        ''' Creating the window also forces creation of the controller, because the controller is
        ''' passed to the window.
        ''' </summary>
        Private ReadOnly _importWindow As New Lazy(Of IChromiumWindow)(Function() ChromiumWindow.CreateWindow(PowerBiLinkMessages.ImportWindowTitle, String.Format("https://{0}/#/{1}", "lorvilin-jsto", "import"), True, _importWindowController.Value))
        Private ReadOnly _importWindowController As New Lazy(Of ImportWindowController)(AddressOf _importModule.Get(Of ImportWindowController))

        Private ReadOnly _updatePaneManager As Lazy(Of WebPaneManager) =
            New Lazy(Of WebPaneManager)(Function() New WebPaneManager(String.Format("https://{0}/#/{1}", "lorvilin-jsto", "update"), PowerBiLinkMessages.UpdatePaneTitle, 375)) '375 = 25 (ornament) + 350 (Content from CSS)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens/Focuses the PowerBI import window
        ''' </summary>
        Public Sub OpenImportWindow() Implements IPowerBiRibbon.OpenImportWindow
            HandleChromiumErrorFor(Sub()
                                       ' Usage is recorded before the window is touched, so a
                                       ' click that then fails is still counted.
                                       StatsTracker.TrackSingleAction(LorviLinActions.PPTPowerBIClickRibbon, PowerBiRuntimeMetadata.GetValue())
                                       Log.Debug("Opening import window")
                                       _importWindow.Value.BringToFront()
                                   End Sub)
        End Sub

        ''' <summary>
        ''' Opens/Focuses the PowerBI import window and waits for its page to be loaded
        ''' </summary>
        Public Async Function OpenImportWindowAsync() As Task
            Dim hasFailed = HandleChromiumErrorFor(Sub()
                                                       _importWindow.Value.BringToFront()
                                                   End Sub)
            ' On failure the error has already been handled, so PageLoaded is not awaited.
            If hasFailed Then Return
            Await _importWindowController.Value.PageLoaded
        End Function

        Public Sub OpenUpdatePane() Implements IPowerBiRibbon.OpenUpdatePane
            Log.AdditionalInfo("Opening Update Pane Verbose")
            HandleChromiumErrorFor(Sub()
                                       StatsTracker.TrackSingleAction(LorviLinActions.PPTPowerBIClickRibbon, PowerBiRuntimeMetadata.GetValue())
                                       ' The presentation is read at click time and captured in
                                       ' the controller factory. The pane stays tied to it even if
                                       ' another window becomes active later.
                                       Dim shownOnPresentation = Engine.PowerPoint.Application.ActiveWindow.Presentation
                                       _updatePaneManager.Value.ShowPane(Function(browser) New UpdatePaneController(shownOnPresentation, browser, AddressOf SendAuthenticationToImportWindow, AddressOf SendGoToSourceToImportWindow), Sub(browser, controller)
                                                                                                                                                                                                                                     ' The second delegate leaves the browser alone while
                                                                                                                                                                                                                                     ' its controller reports an update in progress, so
                                                                                                                                                                                                                                     ' an ongoing update is not reloaded.
                                                                                                                                                                                                                                     If controller.IsUpdating Then Return
                                                                                                                                                                                                                                     browser.Refresh()
                                                                                                                                                                                                                                 End Sub)
                                   End Sub)

        End Sub

        ''' <summary>
        ''' Sends a new imported object's metadata to the update panel
        ''' </summary>
        Public Sub SendAddedImportToUpdatePane(signal As BrowserSignal)
            ' Checking IsValueCreated avoids building the pane just to deliver a signal. When no
            ' pane exists, the signal is dropped.
            If _updatePaneManager.IsValueCreated Then
                _updatePaneManager.Value.TrySendSignal(signal)
            End If
        End Sub


        Private Sub SendAuthenticationToImportWindow()
            _importWindowController.Value.NotifyAuthenticationFromClient()
        End Sub

        Private Sub SendGoToSourceToImportWindow(notifyUrl As String)
            _importWindowController.Value.NotifyGoToSource(notifyUrl)
        End Sub

        ''' <summary>
        ''' Returns False only when the action completes; every caught failure returns True.
        ''' callerName is filled with the calling member's name, for example "OpenImportWindow", and
        ''' is passed to the engine's handler.
        ''' </summary>
        Private Function HandleChromiumErrorFor(action As Action, <CallerMemberName>
                                                Optional callerName As String = "") As Boolean
            Try
                Try
                    action.Invoke()
                    Return False
                Catch ex As Exception
                    ' Any exception first tears down the shared instance and then reaches the
                    ' outer handlers below, so the next call starts with new windows.
                    DisposeRibbon()
                    Throw
                End Try
            Catch ex As UserCancelledOperationException
                ' A user cancellation is silent, and no dialog is shown.
                Return True
            Catch ex As ChromiumUpdateException
                Tools.Extensions.WindowExtensions.SaferShowDialogWithOwner(New ErrorWindow(PowerBiLinkMessages.BinariesUpdateErrorTitle, ex.Message))
            Catch ex As MultipleInstanceException
                Tools.Extensions.WindowExtensions.SaferShowDialogWithOwner(New ErrorWindow(PowerBiLinkMessages.BinariesUpdateMultipleInstances, ex.Message))
            Catch ex As MultipleChromiumVersionException
                Tools.Extensions.WindowExtensions.SaferShowDialogWithOwner(New ErrorWindow(PowerBiLinkMessages.BinariesUpdateErrorTitle, PowerBiLinkMessages.MultipleChromiumVersionError))
            Catch ex As Exception
                ' Anything not matched above goes to the engine's general exception handler.
                Engine.Instance.HandleException(ex, callerName, True, Nothing)
            End Try

            Return True
        End Function

        Public Shared Sub DisposeRibbon()
            ' Only an instance that was actually created is disposed and replaced; otherwise
            ' nothing happens.
            If _lazyInstance.IsValueCreated Then
                _lazyInstance.Value.Dispose()
                _lazyInstance = New Lazy(Of PowerBiRibbon)(Function() New PowerBiRibbon())
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' All steps share one Try, so an exception in one step skips the remaining ones. That
            ' exception is logged as fatal and not rethrown.
            Try
                _importWindow.DisposeInstance()
                _importWindowController.DisposeInstance()
                _updatePaneManager.DisposeInstance()
                If _importWindowController.IsValueCreated Then
                    _importWindowController.Value?.Dispose()
                End If
            Catch ex As Exception
                Log.Fatal("Error While Disposing JSTO", ex)
            End Try
        End Sub

    End Class
End Namespace
