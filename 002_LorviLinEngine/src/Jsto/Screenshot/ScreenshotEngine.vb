Imports System.Drawing
Imports LorviLin.Engine.Jsto.Handlers
Imports LorviLin.Engine.Jsto.Screenshot.Handlers
Imports Xilium.CefGlue

Namespace Jsto.Screenshot
''' <summary>
''' A windowless Chromium browser that loads one page and takes pictures of what it renders. The
''' page's actions arrive through the lorvilin-jsto-com host as JavaScriptAction.
''' </summary>
Friend NotInheritable Class ScreenshotEngine
    Implements IScreenshotEngine

    ''' <summary>
    ''' Rendering counts as idle once no frame has been painted for this long.
    ''' </summary>
    Private Shared ReadOnly IdleDelay As TimeSpan = TimeSpan.FromMilliseconds(500)

    Public Event JavaScriptAction(action As JavaScriptAction) Implements IScreenshotEngine.JavaScriptAction

    Public ReadOnly Property Id As String = Guid.NewGuid().ToString() Implements IScreenshotEngine.Id

    Private ReadOnly _renderHandler As ScreenshotRenderHandler
    Private ReadOnly _client As ScreenshotClient
    Private _browser As CefBrowser

    Public Sub New(url As String, size As Size, instanceName As String)
        ChromiumRuntime.Initialize()
        _renderHandler = New ScreenshotRenderHandler(size)
        _client = New ScreenshotClient(_renderHandler, New DisplayHandler(instanceName))
        AddHandler _client.LifeSpanHandler.AfterCreated, AddressOf OnBrowserCreated
        Dim windowInfo = CefWindowInfo.Create()
        windowInfo.SetAsWindowless(IntPtr.Zero, False)
        CefBrowserHost.CreateBrowser(windowInfo, _client, New CefBrowserSettings(), url)
    End Sub

    Private Sub OnBrowserCreated(browser As CefBrowser)
        _browser = browser
        ComSchemeHandlerFactory.EmitterDictionary(browser.Identifier) = Sub(action) RaiseEvent JavaScriptAction(action)
    End Sub

    Public Async Function WaitUntilRenderingIdleAsync() As Task(Of Object) Implements IScreenshotEngine.WaitUntilRenderingIdleAsync
        While DateTime.UtcNow - _renderHandler.LastPaint < IdleDelay
            Await Task.Delay(100)
        End While
        Return Nothing
    End Function

    Public Function GetScreenshot(Optional rect As Rectangle = Nothing) As Bitmap Implements IScreenshotEngine.GetScreenshot
        Dim rendering = _renderHandler.CurrentRendering
        If rendering Is Nothing Then Throw New InvalidOperationException("The page has not been rendered yet")
        If rect.IsEmpty Then Return rendering
        Using rendering
            Return rendering.Clone(Rectangle.Intersect(rect, New Rectangle(Point.Empty, rendering.Size)), rendering.PixelFormat)
        End Using
    End Function

    Public Sub ExecuteJavaScript(code As String) Implements IScreenshotEngine.ExecuteJavaScript
        _browser?.GetMainFrame().ExecuteJavaScript(code, Nothing, 0)
    End Sub

    Public Sub ExecuteInAllFrames(code As String) Implements IScreenshotEngine.ExecuteInAllFrames
        If _browser Is Nothing Then Return
        For Each name In _browser.GetFrameNames()
            _browser.GetFrame(name)?.ExecuteJavaScript(code, Nothing, 0)
        Next
    End Sub

    Public Sub Reload() Implements IScreenshotEngine.Reload
        _browser?.Reload()
    End Sub

    Public Sub Resize(size As Size) Implements IScreenshotEngine.Resize
        _renderHandler.Resize(size)
        _browser?.GetHost().WasResized()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler _client.LifeSpanHandler.AfterCreated, AddressOf OnBrowserCreated
        If _browser Is Nothing Then Return
        ComSchemeHandlerFactory.EmitterDictionary.Remove(_browser.Identifier)
        _browser.GetHost().CloseBrowser(True)
        _browser = Nothing
    End Sub

    Private NotInheritable Class ScreenshotClient
        Inherits CefClient

        Public ReadOnly LifeSpanHandler As New LifeSpanHandler()
        Private ReadOnly _requestHandler As New RequestHandler()
        Private ReadOnly _renderHandler As CefRenderHandler
        Private ReadOnly _displayHandler As CefDisplayHandler

        Public Sub New(renderHandler As CefRenderHandler, displayHandler As CefDisplayHandler)
            _renderHandler = renderHandler
            _displayHandler = displayHandler
        End Sub

        Protected Overrides Function GetLifeSpanHandler() As CefLifeSpanHandler
            Return LifeSpanHandler
        End Function

        Protected Overrides Function GetRenderHandler() As CefRenderHandler
            Return _renderHandler
        End Function

        Protected Overrides Function GetRequestHandler() As CefRequestHandler
            Return _requestHandler
        End Function

        Protected Overrides Function GetDisplayHandler() As CefDisplayHandler
            Return _displayHandler
        End Function
    End Class
End Class
End Namespace
