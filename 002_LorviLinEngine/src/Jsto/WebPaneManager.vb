' Manages one custom task pane per PowerPoint document window, each hosting a Browser control
' inside a WPF host form with a fixed URL, title and width. Three dictionaries keyed by the same
' window hold the pane, its browser and its UpdatePaneController, and they are kept in step on
' creation and removal. ShowPane first purges panes whose window or pane must be deleted. It then
' builds a new pane for the active window or hands the existing browser to the reuse callback.
' TrySendSignal broadcasts to every controller, and Dispose releases all three dictionaries.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools
Imports LorviLin.Engine.PowerBi.Controller
Imports LorviLin.Engine.PowerBi.Model
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.CustomTaskPaneExtensions
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Jsto.Wpf
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Helpers

Namespace Jsto

    Class WebPaneManager : Implements IDisposable
        Private ReadOnly _customTaskPaneCollection As CustomTaskPaneCollection = Engine.PowerPoint.TaskPanes
        Private ReadOnly _panes As New Dictionary(Of MsPowerPoint.DocumentWindow, CustomTaskPane)
        Private ReadOnly _browsers As New Dictionary(Of MsPowerPoint.DocumentWindow, Browser)
        Private ReadOnly _updatePanesControllers As New Dictionary(Of MsPowerPoint.DocumentWindow, UpdatePaneController)
        Private ReadOnly _url As String
        Private ReadOnly _title As String
        Private ReadOnly _width As Integer

        Sub New(url As String, title As String, width As Integer)
            _url = url
            _title = title
            _width = width
        End Sub

        ''' <summary>
        ''' initialize runs when a window gets its first pane and must return the controller to
        ''' store for it; reuse runs on later calls for a window that already has a pane.
        ''' </summary>
        Public Sub ShowPane(initialize As Func(Of Browser, UpdatePaneController), reuse As Action(Of Browser, UpdatePaneController))
            ClearPanesAndGarbageCollect()

            Dim activeWindow = Engine.PowerPoint.Application.ActiveWindow
            Dim pane = TryGetPane(activeWindow)
            If pane Is Nothing Then
                Dim wpfForm = New WPFHostForm()
                Dim browser As New Browser() With {
                    .StartUrl = _url
                }
                ' The browser is registered before the pane exists, and initialize is called only
                ' after the pane has been added, sized and docked.
                _browsers.Add(activeWindow, browser)
                wpfForm.WPFHost.Child = browser
                pane = _customTaskPaneCollection.Add(wpfForm, _title, activeWindow)
                pane.SetDpiIndependentWidth(_width)
                ' Docked on the right, and the user cannot move it elsewhere.
                pane.DockPosition = MsoCTPDockPosition.msoCTPDockPositionRight
                pane.DockPositionRestrict = MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange
                _panes.Add(activeWindow, pane)
                Dim updatePanesController = initialize(browser)
                _updatePanesControllers.Add(activeWindow, updatePanesController)
                ' When the pane is hidden during an update, it is shown again on a later turn of
                ' the current thread's dispatcher and VerifyIntentAndCancel decides; it is hidden
                ' again only when that call returns True. Hiding with no update in progress is
                ' left alone.
                AddHandler pane.VisibleChanged,
                    Sub()
                        If pane.Visible = False Then
                            If updatePanesController.IsUpdating Then
                                Dim dispatcher = Windows.Threading.Dispatcher.CurrentDispatcher
                                dispatcher.InvokeAsync(
                                    Sub()
                                        pane.Visible = True
                                        Dim cancelled = updatePanesController.VerifyIntentAndCancel()
                                        If cancelled Then pane.Visible = False
                                    End Sub
                                )
                            End If
                        End If
                    End Sub
            Else
                ' reuse receives the active window's browser but the controller of whichever entry
                ' the dictionary enumerates first; if that dictionary is empty the default pair
                ' yields Nothing.
                Dim firstWindowWithUpdate = _updatePanesControllers.FirstOrDefault()
                reuse(TryGetBrowser(activeWindow), firstWindowWithUpdate.Value)
            End If
            ' Reached in both branches, so an existing pane that was hidden is shown again.
            pane.Visible = True
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            _panes?.DisposeDictionnary
            _browsers?.DisposeDictionnary
            _updatePanesControllers?.DisposeDictionnary
        End Sub

        Private Sub ClearPanesAndGarbageCollect()
            ' Iterates over a copy because RemovePane removes entries from _panes, which would
            ' otherwise break the enumeration.
            For Each kvp In New Dictionary(Of MsPowerPoint.DocumentWindow, CustomTaskPane)(_panes)
                If TaskPaneWrapper.CustomTaskPaneCollection.NeedToDeleteWindow(kvp.Key) OrElse
                    TaskPaneWrapper.CustomTaskPaneCollection.NeedToDeletePane(kvp.Value) Then
                    RemovePane(kvp.Value)
                End If
            Next
            ' Forces a full garbage collection on every ShowPane call, after any removals.
            GC.Collect()
        End Sub

        Private Sub RemovePane(pane As CustomTaskPane)
            ' The window is found by searching for the pane itself, and Single throws unless the
            ' pane is registered exactly once; this lookup must come before _panes.Remove below.
            Dim window = _panes.Single(Function(kvp) kvp.Value Is pane).Key

            Dim browser As Browser = TryGetBrowser(window)
            If browser IsNot Nothing Then
                _browsers.Remove(window)
                browser.Dispose()
            End If
            RemoveUpdatePaneController(window)
            _panes.Remove(window)
            _customTaskPaneCollection.Remove(pane)

        End Sub

        Private Sub RemoveUpdatePaneController(window As MsPowerPoint.DocumentWindow)
            Dim updatePaneController As UpdatePaneController = Nothing
            _updatePanesControllers.TryGetValue(window, updatePaneController)
            ' A window with no controller is a no-op.
            If updatePaneController Is Nothing Then
                Return
            End If
            _updatePanesControllers.Remove(window)
            updatePaneController.Dispose()

        End Sub

        ''' <summary>
        ''' Returns Nothing for a window without a pane instead of throwing, which ShowPane uses to
        ''' choose between creating and reusing.
        ''' </summary>
        Private Function TryGetPane(window As MsPowerPoint.DocumentWindow) As CustomTaskPane
            Dim pane As CustomTaskPane = Nothing
            _panes.TryGetValue(window, pane)
            Return pane
        End Function

        Private Function TryGetBrowser(window As MsPowerPoint.DocumentWindow) As Browser
            Dim browser As Browser = Nothing
            _browsers.TryGetValue(window, browser)
            Return browser
        End Function

        Friend Sub TrySendSignal(signal As BrowserSignal)
            ' Each controller gets the signal independently; an exception from one is logged as a
            ' warning and the loop continues with the rest.
            For Each uppc In _updatePanesControllers
                Try
                    uppc.Value.SendSignal(signal)
                Catch ex As Exception
                    Log.Warning($"Could not send signal ""{signal.Name}"" to update pane", ex)
                End Try
            Next
        End Sub

    End Class

End Namespace
