' Disposable screenshot engine contract: runs JavaScript in the page or every frame, reloads,
' resizes, awaits idle rendering, captures bitmaps and raises JavaScriptAction events.
Imports System.Drawing

Namespace Jsto.Screenshot
	Public Interface IScreenshotEngine
		Inherits IDisposable

		ReadOnly Property Id As String
		Event JavaScriptAction(action As JavaScriptAction)
		Function WaitUntilRenderingIdleAsync() As Threading.Tasks.Task(Of Object)
		Function GetScreenshot(Optional ByVal rect As Rectangle = Nothing) As Bitmap
		Sub ExecuteJavaScript(code As String)
		Sub ExecuteInAllFrames(code As String)
		Sub Reload()
		Sub Resize(size As Size)
	End Interface
End Namespace
