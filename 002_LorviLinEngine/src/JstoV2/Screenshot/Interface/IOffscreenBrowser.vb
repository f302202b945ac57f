' Offscreen browser contract: StartAsync takes a URL, a size and an async JavaScript-action
' callback; other members reload, run scripts, resize, zoom and capture optionally cropped
' screenshots.
Imports System.Drawing

Namespace JstoV2.Screenshot.Interface
	Public Interface IOffscreenBrowser
		Inherits IDisposable

		ReadOnly Property Ready() As Boolean
		Function StartAsync(url As String, size As Size, ByVal handleAction As Func(Of Model.JavaScriptActionDto, Task(Of Object))) As Task
		Sub Reload()
		Sub ExecuteJavaScript(code As String)
		Sub Resize(size As Size)
		Function GetScreenshotAsync(Optional ByVal cropRectangle As RectangleF = Nothing) As Task(Of Bitmap)
		Sub SetZoomFactor(zoomFactor As Single)
	End Interface
End Namespace
