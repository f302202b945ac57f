Imports System.Drawing
Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.JstoV2.Handlers
Imports LorviLin.Engine.JstoV2.Handlers.Interface
Imports LorviLin.Engine.JstoV2.Screenshot.Interface

Namespace JstoV2.Screenshot
''' <summary>
''' A WebView2 browser in a form kept off the screen, which loads one page and takes pictures of
''' what it shows. The page's actions go to the handler given to StartAsync.
''' </summary>
Public Class OffscreenBrowser
    Implements IOffscreenBrowser

    Private ReadOnly _resourceProvider As IResourceProvider
    Private _form As Form
    Private _webView As WebView2
    Private _handlers As List(Of IEdgeHandler)
    Private _starting As Task

    Public Sub New(resourceProvider As IResourceProvider)
        _resourceProvider = resourceProvider
    End Sub

    Public ReadOnly Property Ready As Boolean Implements IOffscreenBrowser.Ready

    ''' <summary>
    ''' Starts the browser once; later calls wait for that start.
    ''' </summary>
    Public Function StartAsync(url As String, size As Size, handleAction As Func(Of Model.JavaScriptActionDto, Task(Of Object))) As Task Implements IOffscreenBrowser.StartAsync
        If _starting Is Nothing Then _starting = Engine.Instance.MainThreadDispatcher.Invoke(Function() StartOnMainThreadAsync(url, size, handleAction))
        Return _starting
    End Function

    Private Async Function StartOnMainThreadAsync(url As String, size As Size, handleAction As Func(Of Model.JavaScriptActionDto, Task(Of Object))) As Task
        _form = New Form() With {
            .ShowInTaskbar = False,
            .FormBorderStyle = FormBorderStyle.None,
            .StartPosition = FormStartPosition.Manual,
            .Location = New Point(-32000, -32000),
            .ClientSize = size
        }
        _webView = New WebView2() With {.Dock = DockStyle.Fill}
        _webView.CreationProperties = New CoreWebView2CreationProperties With {.UserDataFolder = Global.LorviLin.Common.Config.FileSystem.EdgeDataPath}
        _form.Controls.Add(_webView)
        _form.Show()
        Await _webView.EnsureCoreWebView2Async()
        _handlers = New List(Of IEdgeHandler) From {
            New ConsoleHandler(),
            New RequestHandler(_resourceProvider, Engine.Instance.MainThreadDispatcher, handleAction)
        }
        _handlers.ForEach(Sub(handler) handler.Attach(_webView.CoreWebView2))
        _webView.CoreWebView2.Navigate(url)
        _Ready = True
    End Function

    Public Sub Reload() Implements IOffscreenBrowser.Reload
        OnMainThread(Sub() _webView.CoreWebView2.Reload())
    End Sub

    Public Sub ExecuteJavaScript(code As String) Implements IOffscreenBrowser.ExecuteJavaScript
        OnMainThread(Sub() _webView.ExecuteScriptAsync(code).FireAndForget(Nothing))
    End Sub

    Public Sub Resize(size As Size) Implements IOffscreenBrowser.Resize
        OnMainThread(Sub() _form.ClientSize = size)
    End Sub

    Public Sub SetZoomFactor(zoomFactor As Single) Implements IOffscreenBrowser.SetZoomFactor
        OnMainThread(Sub() _webView.ZoomFactor = zoomFactor)
    End Sub

    ''' <summary>
    ''' A picture of the page, cropped to cropRectangle unless it is empty.
    ''' </summary>
    Public Async Function GetScreenshotAsync(Optional cropRectangle As RectangleF = Nothing) As Task(Of Bitmap) Implements IOffscreenBrowser.GetScreenshotAsync
        Dim image As New MemoryStream()
        Await Engine.Instance.MainThreadDispatcher.Invoke(Function() _webView.CoreWebView2.CapturePreviewAsync(CoreWebView2CapturePreviewImageFormat.Png, image))
        image.Position = 0
        Dim page As New Bitmap(image)
        If cropRectangle.IsEmpty Then Return page
        Using page
            Dim crop = Rectangle.Intersect(Rectangle.Round(cropRectangle), New Rectangle(Point.Empty, page.Size))
            Return page.Clone(crop, page.PixelFormat)
        End Using
    End Function

    Private Shared Sub OnMainThread(action As Action)
        Engine.Instance.MainThreadDispatcher.Invoke(action)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _form Is Nothing Then Return
        OnMainThread(Sub()
                         _handlers?.ForEach(Sub(handler) handler.Detach())
                         _webView.Dispose()
                         _form.Dispose()
                     End Sub)
        _form = Nothing
    End Sub
End Class
End Namespace
