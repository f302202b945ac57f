Imports System.ComponentModel
Imports System.Runtime.ExceptionServices
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace Jsto.Wpf
    Public Class ChromiumWindowOffScreen
        Inherits WpfWindow
        Implements IDisposable, IChromiumWindow

        ''' <summary>
        ''' When set, closing hides the window so BringToFront can show it again.
        ''' </summary>
        Private ReadOnly Property KeepOpen As Boolean
        Private ReadOnly Property JstoController As IJstoController

        Friend Sub New(windowTitle As String, location As String, keepOpen As Boolean, jstoController As IJstoController)
            _KeepOpen = keepOpen
            _JstoController = jstoController
            DataContext = New ChromiumViewModel(windowTitle)
            Initialize()
            WindowState = Windows.WindowState.Maximized
            Browser.NavigateTo(location)
            ' Wired both ways; Dispose removes the same pair so the controller keeps no reference
            ' to a disposed browser.
            AddHandler Browser.JavaScriptAction, AddressOf jstoController.HandleJavaScriptAction
            AddHandler jstoController.RaiseJavaScriptEvent, AddressOf Browser.ExecuteJavaScript
        End Sub

        Private Sub Initialize()
            Try
                InitializeComponent()
            Catch ex As Exception
                ' Rethrows the inner exception with its original stack trace instead of the XAML
                ' wrapper.
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler Browser.JavaScriptAction, AddressOf JstoController.HandleJavaScriptAction
            RemoveHandler JstoController.RaiseJavaScriptEvent, AddressOf Browser.ExecuteJavaScript
            Browser?.Dispose()
        End Sub

        Public Sub BringToFront() Implements IChromiumWindow.BringToFront
            ' Makes sure the user sees the assigned taskpane by bringing it
            ' to the front by making it visible,
            ' setting the state to normal, showing it and activating it, so
            ' it gets focus and is brought to the forefront of all other windows
            ' Note: .Visible = True can screw up the position, so we don't call it
            If WindowState = Windows.WindowState.Minimized Then
                WindowState = Windows.WindowState.Normal
            End If
            Show()
            Activate()
            ' Tells the page it is visible; matched by the False sent when closing hides the
            ' window.
            NotifyVisibility(True)
        End Sub

        Private Sub ChromiumWindow_OnClosing(sender As Object, e As CancelEventArgs)
            ' Prevent Window being effectively close when red crox is pressed.
            If KeepOpen Then
                ' Cancelling keeps the window alive; without KeepOpen the close proceeds normally.
                e.Cancel = True
                ' NEVER USE Close() when you want to re-show the window afterward
                Visibility = Visibility.Hidden
                NotifyVisibility(False)
            End If
        End Sub

        Private Sub NotifyVisibility(visible As Boolean)
            ' Example: True runs window.dispatchEvent(new CustomEvent('@import/VISIBILITY', {
            ' detail: true })).
            Browser.ExecuteJavaScript($"window.dispatchEvent(new CustomEvent('{JstoJavaScriptActionTypes.VISIBILITY}', {{ detail: {If(visible, "true", "false")} }}))")
        End Sub
    End Class
End Namespace
