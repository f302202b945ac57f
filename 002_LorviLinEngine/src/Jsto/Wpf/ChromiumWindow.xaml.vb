' Hosts a Chromium (CEF) browser as a native child window laid over a WPF window, and connects the
' page to an IJstoController. CreateWindow picks this class or the off-screen variant. The
' constructor subscribes the controller's script event and loads the XAML. The first layout pass
' then creates the browser over ContentPlaceholder. Once CEF reports the browser, actions from the
' page are routed through OnJavaScriptAction, and every later resize realigns the child window.
' WpfClient is the CefClient for the off-screen Browser control: it hands CEF its handlers and
' forwards the lifespan AfterCreated event to that owner.
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports Xilium.CefGlue

Namespace Jsto.Wpf
Public Class ChromiumWindow
    Implements IChromiumWindow


    ''' <summary>
    ''' Address loaded by CreateBrowser when the overlay is created.
    ''' </summary>
    Private ReadOnly _location As String
    ''' <summary>
    ''' When True, closing the window only hides it (see ChromiumWindow_OnClosing).
    ''' </summary>
    Private ReadOnly Property KeepOpen As Boolean
    ''' <summary>
    ''' Stays Nothing until OnBrowserCreated runs. ExecuteJavaScript, ResizeBrowser and ShowDevTools
    ''' do nothing before then.
    ''' </summary>
    Private Property Browser As CefBrowser
    Private ReadOnly Property Client As HybridWpfClient
    Private ReadOnly Property WindowInfo As CefWindowInfo
    Private ReadOnly Property JstoController As IJstoController
    ''' <summary>
    ''' Set at the start of CreateBrowserOverlay, so ArrangeOverride attempts creation once, even if
    ''' that attempt throws.
    ''' </summary>
    Private _browserOverlayCreated As Boolean = False

    ''' <summary>
    ''' Private: callers obtain windows through CreateWindow, which may return the off-screen
    ''' variant instead.
    ''' </summary>
    Private Sub New(windowTitle As String, location As String, keepWindowOpen As Boolean, controller As IJstoController)
        MyBase.New(False)
        _location = location
        Me.KeepOpen = keepWindowOpen
        Me.JstoController = controller

        ChromiumRuntime.Initialize()

        WindowInfo = CefWindowInfo.Create()
        Client = New HybridWpfClient()

        DataContext = New ChromiumViewModel(windowTitle)
        WindowState = WindowState.Maximized

        ' Script raised by the controller runs in this browser's main frame. Dispose detaches it
        ' again.
        AddHandler controller.RaiseJavaScriptEvent, AddressOf ExecuteJavaScript
        ' Loads the XAML, which supplies ContentPlaceholder used by GetDisplayRectangle.
        Initialize()
    End Sub

    ''' <summary>
    ''' Restores a minimized window before showing it, then tells the page it is visible. A
    ''' maximized window is resized to its monitor's work area again.
    ''' </summary>
    Public Sub BringToFront() Implements IChromiumWindow.BringToFront
        If WindowState = WindowState.Minimized Then WindowState = WindowState.Normal

        Show()
        Activate()
        NotifyVisibility(True)

        If WindowState = WindowState.Maximized Then ExpandWindowToMonitorSize()
    End Sub

    ''' <summary>
    ''' Uses the off-screen window when the user setting forces it, or when no connected screen
    ''' shares the main window's scale factor. It also falls back to the off-screen window when
    ''' anything here throws, including this class's constructor.
    ''' </summary>
    Public Shared Function CreateWindow(windowTitle As String, location As String, keepOpen As Boolean, jstoController As IJstoController) As IChromiumWindow
        Try
            If Config.LocalSettings.UserSettings.Instance.ForceCefOffScreenDisplayMode OrElse Not IsMainWindowScreenStillPlugged() Then
                Return New ChromiumWindowOffScreen(windowTitle, location, keepOpen, jstoController)
            Else
                Return New ChromiumWindow(windowTitle, location, keepOpen, jstoController)
            End If
        Catch
            Return New ChromiumWindowOffScreen(windowTitle, location, keepOpen, jstoController)
        End Try
    End Function

    Private Sub NotifyVisibility(visible As Boolean)
        ExecuteJavaScript($"window.dispatchEvent(new CustomEvent('{"@import/VISIBILITY"}', {{ detail: {If(visible, "true", "false")} }}))", Nothing, 0)
    End Sub

    ''' <summary>
    ''' Treats the screen as still plugged in if some screen has the same horizontal scale factor as
    ''' the main window.
    ''' </summary>
    Private Shared Function IsMainWindowScreenStillPlugged() As Boolean
        Return Helpers.ScreenHelper.GetAllScaleFactors().Contains(Helpers.ScreenHelper.GetScreenScalingFromMainWindow().Item1)
    End Function

    ''' <summary>
    ''' Has the signature of the controller's RaiseJavaScriptEvent. The null-conditional calls make
    ''' it a no-op until the browser and its main frame exist.
    ''' </summary>
    Private Sub ExecuteJavaScript(code As String, url As String, line As Integer)
        _Browser?.GetMainFrame()?.ExecuteJavaScript(code, url, line)
    End Sub

    ''' <summary>
    ''' Fills the screen's working area with one native call and no immediate repaint (last argument
    ''' False).
    ''' </summary>
    Private Sub MoveToScreen(screen As WpfScreen)
        Dim target = screen.WorkingArea
        NativeAPI.MoveWindow(GetCurrentWindowHwnd(), CInt(target.X), CInt(target.Y), CInt(target.Width), CInt(target.Height), False)
    End Sub

    ''' <summary>
    ''' Opens DevTools in a separate popup window with its own client and default settings.
    ''' </summary>
    Private Sub ShowDevTools()
        If Browser Is Nothing Then Return

        Dim devToolsInfo = CefWindowInfo.Create()
        devToolsInfo.SetAsPopup(IntPtr.Zero, "DevTools")
        Browser.GetHost().ShowDevTools(devToolsInfo, New DevToolsClient(), New CefBrowserSettings(), New CefPoint(0, 0))
    End Sub

    Private Sub Initialize()
        Try
            InitializeComponent()
        Catch e As Exception
            ' Rethrows the inner exception with its original stack trace, so callers see the real
            ' cause instead of the wrapper.
            ExceptionDispatchInfo.Capture(e.InnerException).Throw()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the CEF browser as a child of this window's HWND, placed over ContentPlaceholder.
    ''' CEF loads _location into it.
    ''' </summary>
    Private Sub CreateBrowserOverlay()
        Try
            _browserOverlayCreated = True

            Dim thisHwnd As IntPtr = GetCurrentWindowHwnd()
            WindowInfo.SetAsChild(thisHwnd, GetDisplayRectangle(thisHwnd))

            ' The languages are sent as the UI culture followed by English fallbacks. The
            ' background is opaque white.
            Dim settings As New CefBrowserSettings With {
                    .AcceptLanguageList = $"{LorviLin.Common.Language.LangManager.LorviLinUICulture},en-US,en",
                    .BackgroundColor = New CefColor(255, 255, 255, 255)
                }

            ' Subscribed before CreateBrowser so the creation notification cannot be missed.
            AddHandler Client.BrowserCreated, AddressOf OnBrowserCreated
            CefBrowserHost.CreateBrowser(WindowInfo, Client, settings, _location)
        Catch e As Exception
            Engine.Instance.HandleException(e, NameOf(ChromiumWindow), True, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the native browser window aligned with ContentPlaceholder, in device pixels.
    ''' </summary>
    Private Sub ResizeBrowser()
        Try
            Dim thisHwnd As IntPtr = GetCurrentWindowHwnd()
            If Browser IsNot Nothing Then
                Dim browserHwnd As IntPtr = Browser.GetHost().GetWindowHandle()
                Dim windowRectangle As CefRectangle = GetDisplayRectangle(thisHwnd)
                NativeAPI.MoveWindow(browserHwnd, windowRectangle.X, windowRectangle.Y, windowRectangle.Width, windowRectangle.Height, False)
            End If
        Catch e As Exception
            Engine.Instance.HandleException(e, NameOf(ChromiumWindow), True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the placeholder's WPF units into device pixels relative to this window. Example:
    ''' with scaling 1.5 and the placeholder at (10,40) with size 800x600, the result is
    ''' (15,60,1200,900).
    ''' </summary>
    Private Function GetDisplayRectangle(windowHandle As IntPtr) As CefRectangle
        Dim windowScaling = Helpers.ScreenHelper.GetScreenScalingFromHandle(windowHandle)
        Dim placeholderPointFromOrigin = ContentPlaceholder.TranslatePoint(New Point(0, 0), Me)
        Dim contentWidth = CInt(ContentPlaceholder.ActualWidth * windowScaling.Item1)
        Dim contentHeight = CInt(ContentPlaceholder.ActualHeight * windowScaling.Item2)
        Dim marginLeft = CInt(placeholderPointFromOrigin.X * windowScaling.Item1)
        Dim marginTop = CInt(placeholderPointFromOrigin.Y * windowScaling.Item2)

        Return New CefRectangle(marginLeft, marginTop, contentWidth, contentHeight)
    End Function

    Private Function GetCurrentWindowHwnd() As IntPtr
        Dim interopHelper = New WindowInteropHelper(Me)
        ' Creates the HWND if needed, so this also works when layout runs before the window is
        ' shown.
        interopHelper.EnsureHandle()

        Return interopHelper.Handle
    End Function

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)

        Try
            ' Falls back to the primary screen when no screen matches the main window's scaling.
            MoveToScreen(If(Helpers.ScreenHelper.GetScreenWithSameScalingAsMainWindow(), WpfScreen.Primary))
        Catch ex As Exception
            ' Makes later CreateWindow calls choose the off-screen window.
            Config.LocalSettings.UserSettings.Instance.ForceCefOffScreenDisplayMode = True
            Engine.Instance.HandleException(ex, NameOf(ChromiumWindow), True, Nothing)
        End Try
    End Sub

    Protected Overrides Function ArrangeOverride(arrangeBounds As Size) As Size
        ' Creation waits for the first arrange, when the window's size is known. Every arrange
        ' pass then realigns the child window.
        If Not _browserOverlayCreated Then
            CreateBrowserOverlay()
        End If

        ResizeBrowser()

        Return MyBase.ArrangeOverride(arrangeBounds)
    End Function

    Private Sub ChromiumWindow_OnSizeChanged(sender As Object, e As SizeChangedEventArgs)
        ResizeBrowser()
    End Sub

    Private Sub ChromiumWindow_OnStateChanged(sender As Object, e As EventArgs)
        If WindowState = WindowState.Maximized Then ExpandWindowToMonitorSize()
    End Sub

    ''' <summary>
    ''' Turns the maximized state into a Normal window covering the monitor's work area. The
    ''' monitor's pixel rectangle is divided by the screen scaling. Example: a 2880-pixel-wide work
    ''' area at scaling 1.5 gives Width 1920.
    ''' </summary>
    Private Sub ExpandWindowToMonitorSize()
        Try
            Dim currentHWnd = WindowExtensions.GetWindowHandle(Me)

            Dim hMon = NativeAPI.MonitorFromWindow(currentHWnd, 2)
            Log.Info($"monitor: {hMon}")
            Dim mi As New NativeAPI.MONITORINFO
            NativeAPI.GetMonitorInfo(hMon, mi)

            Dim screen As WpfScreen = WpfScreen.GetScreenFrom(currentHWnd)
            Dim scaling = screen.GetScaling()
            Width = Math.Abs((mi.rcWork.right - mi.rcWork.left) / scaling.Item1)
            Height = Math.Abs((mi.rcWork.bottom - mi.rcWork.top) / scaling.Item2)
            Left = mi.rcWork.left / scaling.Item1
            Top = mi.rcWork.top / scaling.Item2

            ' Posted to the dispatcher, so the state becomes Normal after this handler returns.
            ' OnStateChanged then sees Normal and does not expand again.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(CType(Sub()
                                                                       WindowState = WindowState.Normal
                                                                   End Sub, Action))

        Catch ex As Exception
            Log.Fatal($"{NameOf(ChromiumWindow)} {NameOf(ExpandWindowToMonitorSize)} error on resize", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the client reports the new browser. Registers this window as the receiver of page
    ''' actions, keyed by browser identifier.
    ''' </summary>
    Private Sub OnBrowserCreated(createdBrowser As CefBrowser)
        Me.Browser = createdBrowser
        Jsto.Handlers.ComSchemeHandlerFactory.EmitterDictionary.Add(Me.Browser.Identifier, New Action(Of JavaScriptAction)(AddressOf Me.OnJavaScriptAction))

        ' The first resize is deferred to the main thread at idle priority, after pending layout.
        Engine.Instance.MainThreadDispatcher.InvokeAsync(CType(Sub()
                                                                   ResizeBrowser()
                                                               End Sub, Action), DispatcherPriority.ApplicationIdle)
    End Sub

    Private Sub OnJavaScriptAction(action As JavaScriptAction)
        ' Only "@dev/OPEN_DEV_TOOLS" is handled here, and it is resolved immediately with Nothing.
        ' All other action types go to the controller.
        Select Case action.Type
            Case "@dev/OPEN_DEV_TOOLS"
                ShowDevTools()
                action.Resolve(Nothing)
            Case Else
                JstoController.HandleJavaScriptAction(action)
        End Select
    End Sub

    Private Sub ChromiumWindow_OnClosing(sender As Object, e As ComponentModel.CancelEventArgs)
        ' Cancels the close, hides the window and tells the page. Without KeepOpen the close
        ' proceeds.
        If KeepOpen Then
            e.Cancel = True
            Visibility = Visibility.Hidden
            NotifyVisibility(False)
        End If
    End Sub

    ''' <summary>
    ''' Detaches the handlers added in the constructor and in CreateBrowserOverlay.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Client.BrowserCreated, AddressOf OnBrowserCreated
        RemoveHandler JstoController.RaiseJavaScriptEvent, AddressOf ExecuteJavaScript
    End Sub

End Class


Friend NotInheritable Class WpfClient
    Inherits CefClient
    Implements IDisposable

    Private ReadOnly _lifeSpanHandler As Jsto.Handlers.LifeSpanHandler = New Jsto.Handlers.LifeSpanHandler()
    Private ReadOnly _contextMenuHandler As Jsto.Handlers.ContextMenuHandler = New Jsto.Handlers.ContextMenuHandler()
    Private ReadOnly _requestHandler As Jsto.Handlers.RequestHandler = New Jsto.Handlers.RequestHandler()
    Private ReadOnly _renderHandler As Handlers.RenderHandler
    Private ReadOnly _displayHandler As Jsto.Handlers.DisplayHandler
    Private _owner As Browser

    ''' <summary>
    ''' The owner receives AfterCreated from the lifespan handler and receives the render callbacks
    ''' through RenderHandler.
    ''' </summary>
    Public Sub New(owner As Browser)
        _owner = owner
        _renderHandler = New Handlers.RenderHandler(_owner)
        _displayHandler = New Jsto.Handlers.DisplayHandler("JSTO")

        AddHandler _lifeSpanHandler.AfterCreated, AddressOf _owner.HandleAfterCreated
    End Sub

    Protected Overrides Function GetDisplayHandler() As CefDisplayHandler
        Return _displayHandler
    End Function

    Protected Overrides Function GetLifeSpanHandler() As CefLifeSpanHandler
        Return _lifeSpanHandler
    End Function

    Protected Overrides Function GetRenderHandler() As CefRenderHandler
        Return _renderHandler
    End Function

    Protected Overrides Function GetRequestHandler() As CefRequestHandler
        Return _requestHandler
    End Function

    Protected Overrides Function GetContextMenuHandler() As CefContextMenuHandler
        Return _contextMenuHandler
    End Function

    ''' <summary>
    ''' Detaches the owner's AfterCreated handler, then disposes the owner. Finally clears the
    ''' reference even if that Dispose throws, so a repeated call skips both steps.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        If _lifeSpanHandler IsNot Nothing AndAlso _owner IsNot Nothing Then
            RemoveHandler _lifeSpanHandler.AfterCreated, AddressOf _owner.HandleAfterCreated
        End If

        Try
            _owner?.Dispose()
        Finally
            _owner = Nothing
        End Try
    End Sub
End Class
End Namespace
