' Switches the colors toolbar between a floating WPF window and a docked Office task pane, keeping
' one of each per PowerPoint document window in two shared dictionaries. ShowWindow and ShowPane
' both purge stale panes first, then look up the active document window. ShowPane closes any
' floating window for that document window before it reuses or creates a pane. The shared fields
' _window and _pane point at whichever entry was handled last. ClosePaneAndShowWindow goes the
' other way, from pane to window, on the main dispatcher.
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.ColorsToolbar
    <Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)>
    Public Class ColorsToolbarHostForm
        Inherits SimplePptPaneHostFormBase

        ''' <summary>
        ''' Pane most recently fetched or created for the active document window. The visibility
        ''' handler, ClosePane and the teardown all act on this single field.
        ''' </summary>
        Private Shared _pane As Microsoft.Office.Tools.CustomTaskPane

#Region "Window"

        ''' <summary>
        ''' Floating windows keyed by document window. An entry can hold Nothing after its window
        ''' closes, and ShowWindow treats that as needing a new window.
        ''' </summary>
        Private Shared ReadOnly Windows As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow, ColorsWindow)
        Private Shared _window As ColorsWindow

#End Region

        ''' <summary>
        ''' Task panes keyed by document window. They are registered through AddPane and purged by
        ''' ClearPanesAndGarbageCollect.
        ''' </summary>
        Private Shared ReadOnly Panes As New Dictionary(Of Microsoft.Office.Interop.PowerPoint.DocumentWindow, Microsoft.Office.Tools.CustomTaskPane)

        ''' <summary>
        ''' True when the active document window has either a floating window or a pane. The lookup
        ''' also overwrites _window with that document window's entry, or with Nothing when there is
        ''' none.
        ''' </summary>
        Public Shared ReadOnly Property IsColorsToolbarOpen As Boolean
            Get
                Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActivePresentation.TryGetActiveWindow
                Windows.TryGetValue(activeWindow, _window)
                Dim pane As Microsoft.Office.Tools.CustomTaskPane = TryGetPane(Panes, activeWindow)
                Return _window IsNot Nothing OrElse pane IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Set before CreatePane runs, so the new ColorsPane binds to the view model passed to
        ''' ShowPane or built by ClosePaneAndShowWindow.
        ''' </summary>
        Private Shared Property ViewModel As ColorsToolbarViewModel

        Public Shared Sub ShowWindow(colorsToolbarViewModel As ColorsToolbarViewModel)

            ClearPanesAndGarbageCollect(Panes)

            Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActivePresentation.TryGetActiveWindow
            Dim existingWindow As Boolean = Windows.TryGetValue(activeWindow, _window)

            ' A window that is no longer loaded is replaced with a new one. existingWindow decides
            ' between adding a new key and overwriting a key that holds Nothing or a closed
            ' window.
            If _window Is Nothing OrElse Not _window.IsLoaded Then
                _window = New ColorsWindow(colorsToolbarViewModel, Engine.PowerPoint.Application.ActivePresentation)
                If Not existingWindow Then
                    Windows.Add(activeWindow, _window)
                Else
                    Windows(activeWindow) = _window
                End If
            End If

            _window.Show()
            ' The Closed handler resets the dictionary entry to Nothing, so the next ShowWindow
            ' builds a fresh window.
            AddHandler _window.Closed, AddressOf OnWindowClosed

        End Sub

        Public Shared Sub ShowPane(colorsToolbarViewModel As ColorsToolbarViewModel, position As Microsoft.Office.Core.MsoCTPDockPosition)

            ClearPanesAndGarbageCollect(Panes)

            Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActivePresentation.TryGetActiveWindow
            Windows.TryGetValue(activeWindow, _window)

            ' The WPF window is closed through the main dispatcher. Invoke blocks until that
            ' finishes, so _window is already Nothing before the pane is set up.
            If _window IsNot Nothing Then
                Engine.Instance.MainThreadDispatcher.Invoke(Sub()
                                                                _window.Close()
                                                                _window = Nothing
                                                            End Sub)
            End If

            ViewModel = colorsToolbarViewModel

            ' Reuses the pane already registered for this document window. Otherwise CreatePane
            ' stores a new one in _pane.
            _pane = TryGetPane(Panes, Engine.PowerPoint.Application.ActiveWindow)

            If _pane Is Nothing Then
                CreatePane(Engine.PowerPoint.Application.ActiveWindow)
            End If

            ' The restriction is lifted so the dock position can be set, then locked with NoChange
            ' so the pane keeps the requested side.
            _pane.DockPositionRestrict = Microsoft.Office.Core.MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNone
            _pane.DockPosition = position
            _pane.DockPositionRestrict = Microsoft.Office.Core.MsoCTPDockPositionRestrict.msoCTPDockPositionRestrictNoChange
            _pane.Visible = True

            OpenPane()

        End Sub

        Public Shared Function GetPaneDockPosition() As Microsoft.Office.Core.MsoCTPDockPosition
            _pane = TryGetPane(Panes, Engine.PowerPoint.Application.ActiveWindow)
            If _pane Is Nothing Then
                ' Left is the answer when no pane exists yet for the active document window.
                Return Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionLeft
            Else
                Return _pane.DockPosition
            End If
        End Function

        ''' <summary>
        ''' Detaches itself first, because the TryGetValue below reassigns _window to the active
        ''' document window's entry.
        ''' </summary>
        Private Shared Sub OnWindowClosed(sender As Object, e As EventArgs)
            RemoveHandler _window.Closed, AddressOf OnWindowClosed
            Dim activeWindow = Engine.PowerPoint.Application.ActivePresentation.TryGetActiveWindow
            If Windows.TryGetValue(activeWindow, _window) Then
                Windows(activeWindow) = Nothing
                _window = Nothing
            End If
        End Sub

#Region "Panes"

        ''' <summary>
        ''' Each pane gets its own host form, whose WPF host carries the ColorsPane. AddPane
        ''' registers the result in Panes under the given document window.
        ''' </summary>
        Private Shared Sub CreatePane(activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow)
            Dim control As New ColorsToolbarHostForm
            control.WPFHost.Child = New ColorsPane(ViewModel)
            _pane = control.AddPane(Panes, activeWindow, 100, " ")
        End Sub

        ''' <summary>
        ''' Reading Visible on a disposed pane throws ObjectDisposedException. In that case the
        ''' handler is detached and the reference is dropped instead.
        ''' </summary>
        Private Shared Sub OnPaneVisibilityChanged(sender As Object, e As EventArgs)
            Try
                If _pane.Visible Then
                    OpenPane()
                End If
            Catch ex As ObjectDisposedException
                HandlePaneVisibilityChanges()
            End Try
        End Sub

        Private Shared Sub OpenPane()
            AddHandler _pane.VisibleChanged, AddressOf OnPaneVisibilityChanged
        End Sub

        ''' <summary>
        ''' Unsubscribes before disposing, so the handler is not left attached to a disposed pane,
        ''' and then clears the field.
        ''' </summary>
        Private Shared Sub HandlePaneVisibilityChanges()
            If _pane Is Nothing Then
                Return
            End If
            RemoveHandler _pane.VisibleChanged, AddressOf OnPaneVisibilityChanged
            _pane.Dispose()
            _pane = Nothing
        End Sub

        Private Shared Sub ClosePane()
            If _pane Is Nothing Then
                Return
            End If
            ' The pane is hidden before teardown, so it disappears from the document window before
            ' it is disposed.
            _pane.Visible = False
            HandlePaneVisibilityChanges()
        End Sub

        Public Shared Sub ClosePaneAndShowWindow()
            ' Queued with InvokeAsync, so the caller returns before the switch happens. The new
            ' view model takes the active presentation's theme colors, without the hyperlink
            ' color.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub()
                                                                 Dim activeWindow As Microsoft.Office.Interop.PowerPoint.DocumentWindow = Engine.PowerPoint.Application.ActiveWindow
                                                                 ViewModel = New ColorsToolbarViewModel(
                                                                     New PowerPoint.ConversionTools.RecoloringTool.ColorReplacementPanel.ColorPickers.ColorProviders.PresentationThemeColorsProviderWithoutHyperLinkColor(activeWindow.Application.ActivePresentation),
                                                                     activeWindow.Application.ActivePresentation
                                                                 )
                                                                 ClosePane()
                                                                 ShowWindow(ViewModel)
                                                             End Sub)

        End Sub


#End Region

    End Class

End Namespace
