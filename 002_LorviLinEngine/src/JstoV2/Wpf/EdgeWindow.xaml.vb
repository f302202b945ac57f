' Hosts a WebView2 browser in a WPF window that hides instead of closing, so the same page stays
' alive between uses. The constructor sets the data context, browser data folder and start page.
' Once the browser core is ready, the console, UI-control and request handlers are attached to it
' and script calls are enabled. Hiding and showing are reported to the page through a custom DOM
' event. Maximizing is replaced by sizing the window to the monitor work area in the Normal state.
' Dispose turns off the hide-on-close behaviour, detaches the handlers and closes the window for
' real.
Imports System.ComponentModel
Imports System.Runtime.ExceptionServices
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.JstoV2.Handlers
Imports LorviLin.Engine.JstoV2.Handlers.Interface
Imports LorviLin.Engine.JstoV2.Helpers
Imports LorviLin.Engine.JstoV2.Model
Imports LorviLin.Engine.Tools.WindowsAPI
Imports Microsoft.Web.WebView2.Wpf

Namespace JstoV2.Wpf
''' <summary>
''' Логика взаимодействия для EdgeWindow.xaml
''' </summary>
Partial Public Class EdgeWindow
	Inherits Tools.LorviLinTheme.Windows.WpfWindow
	Implements IDisposable

	Private Property IsDisposing As Boolean = False

	''' <summary>
	''' Always True here, so closing only hides the window unless IsDisposing has been set by
	''' Dispose.
	''' </summary>
	Private ReadOnly Property KeepOpen As Boolean = True

	Private ReadOnly _handlers() As IEdgeHandler

	Private _browserOverlayCreated As Boolean = False
	Private _initialized As Boolean = False

	Public Sub New(edgeViewModel As IEdgeViewModel, source As Uri, resourceProvider As IResourceProvider)
		MyBase.New(False)
		Me.WindowState = WindowState.Maximized
		Me.DataContext = edgeViewModel
		Me.Initialize()
		' The creation properties are assigned before Source so that the browser environment
		' starts with this user data folder.
		WebView.CreationProperties = New CoreWebView2CreationProperties With {
			.UserDataFolder = Global.LorviLin.Common.Config.FileSystem.EdgeDataPath
		}
		WebView.Source = source
		AddHandler WebView.CoreWebView2InitializationCompleted, AddressOf OnWebViewInitialized
		_handlers = {
			New ConsoleHandler(),
			New EdgeUIControlsHandler(),
			New RequestHandler(resourceProvider, WebView.Dispatcher, ActionHandlerFactory.FromObject(Me))
		}
	End Sub

	Private Sub OnWebViewInitialized()
		' The handlers are attached only here, because CoreWebView2 exists only after this event
		' fires.
		_handlers.Attach(WebView.CoreWebView2)
		_initialized = True
	End Sub

	Public Sub BringToFront()
		If WindowState = WindowState.Minimized Then
			WindowState = WindowState.Normal
		End If

		Show()
		Activate()
		NotifyVisibility(True)
		' The window may already be maximized, in which case StateChanged will not fire, so the
		' work-area sizing is applied directly.
		If WindowState = WindowState.Maximized Then
			ExpandWindowToMonitorSize()
		End If
	End Sub

	Private Sub NotifyVisibility(visible As Boolean)
		' Before initialization there is no core to run script on, so visibility changes are
		' dropped, not queued.
		If Not _initialized Then Return
		' The doubled braces are escapes, so for visible = False the page receives a CustomEvent
		' whose detail is false.
		ExecuteJavaScript($"window.dispatchEvent(new CustomEvent('{"@import/VISIBILITY"}', {{ detail: {If(visible, "true", "false")} }}))")
	End Sub

	Protected Sub ExecuteJavaScript(code As String)
		WebView.Dispatcher.Invoke(
			Sub()
				' The script result is discarded, and Invoke makes calls from any thread run on
				' the WebView's own thread.
				WebView.ExecuteScriptAsync(code).FireAndForget(Nothing)
			End Sub
		)
	End Sub

	Private Sub Initialize()
		Try
			InitializeComponent()
		Catch ex As Exception
			ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
		End Try
	End Sub

	Private Sub CreateBrowserOverlay()
		Try
			_browserOverlayCreated = True
		Catch ex As Exception
			Engine.Instance.HandleException(ex, NameOf(EdgeWindow), True, Nothing)
		End Try
	End Sub

	Protected Overrides Function ArrangeOverride(arrangeBounds As System.Windows.Size) As System.Windows.Size
		' The flag is set on the first arrange pass, so later passes skip this call.
		If Not _browserOverlayCreated Then CreateBrowserOverlay()
		Return MyBase.ArrangeOverride(arrangeBounds)
	End Function

	Private Sub EdgeWindow_OnStateChanged(sender As Object, e As EventArgs)
		If WindowState = WindowState.Maximized Then
			ExpandWindowToMonitorSize()
		End If
	End Sub

	Private Sub ExpandWindowToMonitorSize()
		Try
			Dim windowHandle = Me.GetWindowHandle()
			Dim monitor = NativeAPI.MonitorFromWindow(windowHandle, 2)
			Log.Info($"{NameOf(monitor)}: {monitor}", Nothing)
			Dim monitorInfo As New NativeAPI.MONITORINFO
			NativeAPI.GetMonitorInfo(monitor, monitorInfo)
			Dim screen = WpfScreen.GetScreenFrom(windowHandle)
			Dim scaling = screen.GetScaling()

			' Work-area pixels are divided by the screen scaling to get WPF units; for example,
			' 2560 px at scaling 1.25 gives a width of 2048.
			Width = Math.Abs((monitorInfo.rcWork.right - monitorInfo.rcWork.left) / scaling.Item1)
			Height = Math.Abs((monitorInfo.rcWork.bottom - monitorInfo.rcWork.top) / scaling.Item2)
			Left = monitorInfo.rcWork.left / scaling.Item1
			Top = monitorInfo.rcWork.top / scaling.Item2
			' Switching back to Normal is queued so that the explicit bounds above are used
			' instead of the system's maximized bounds, and the resulting StateChanged sees Normal
			' and does not resize again.
			Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub()
																 Me.WindowState = WindowState.Normal
															 End Sub)
		Catch ex As Exception
			Log.Fatal($"{NameOf(EdgeWindow)} {NameOf(ExpandWindowToMonitorSize)} error on resize", ex)
		End Try
	End Sub

	Protected Overridable Sub EdgeWindow_OnClosing(sender As Object, e As CancelEventArgs)
		' While disposing, the close goes ahead.
		If Not KeepOpen OrElse IsDisposing Then Return
		e.Cancel = True
		Me.Visibility = Visibility.Hidden
		NotifyVisibility(False)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Me.IsDisposing = True
		_handlers.Detach()
		' The WebView is disposed and the window closed on the WebView's dispatcher, so Dispose
		' may be called from another thread.
		Me.WebView.Dispatcher.Invoke(
			Sub()
				Me.WebView.Dispose()
				Me.Close()
			End Sub
		)
	End Sub
End Class
End Namespace
