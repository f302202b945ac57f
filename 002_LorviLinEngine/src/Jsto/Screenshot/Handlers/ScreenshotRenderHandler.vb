Imports System.Drawing
Imports System.Drawing.Imaging
Imports Xilium.CefGlue

Namespace Jsto.Screenshot.Handlers
''' <summary>
''' Off-screen rendering of the screenshot browser: each painted frame is copied into
''' CurrentRendering, and the time of the last paint tells when rendering has gone idle.
''' </summary>
Friend NotInheritable Class ScreenshotRenderHandler
    Inherits CefRenderHandler
    Implements IScreenshotRenderHandler

    Private ReadOnly _lock As New Object()
    Private _size As Size
    Private _rendering As Bitmap

    Public Sub New(size As Size)
        _size = size
        LastPaint = DateTime.UtcNow
    End Sub

    Public Property LastPaint As DateTime

    ''' <summary>
    ''' A copy of the last frame, which the caller disposes; Nothing before the first paint.
    ''' </summary>
    Public ReadOnly Property CurrentRendering As Bitmap Implements IScreenshotRenderHandler.CurrentRendering
        Get
            SyncLock _lock
                Return If(_rendering Is Nothing, Nothing, New Bitmap(_rendering))
            End SyncLock
        End Get
    End Property

    Public Sub Resize(size As Size) Implements IScreenshotRenderHandler.Resize
        SyncLock _lock
            _size = size
        End SyncLock
    End Sub

    Protected Overrides Function GetAccessibilityHandler() As CefAccessibilityHandler
        Return Nothing
    End Function

    Protected Overrides Sub GetViewRect(browser As CefBrowser, ByRef rect As CefRectangle)
        SyncLock _lock
            rect = New CefRectangle(0, 0, _size.Width, _size.Height)
        End SyncLock
    End Sub

    Protected Overrides Sub OnPaint(browser As CefBrowser, type As CefPaintElementType, dirtyRects As CefRectangle(), buffer As IntPtr, width As Integer, height As Integer)
        If type <> CefPaintElementType.View Then Return
        ' The buffer belongs to CEF for this call only, so the frame is copied out now.
        Using frame As New Bitmap(width, height, width * 4, PixelFormat.Format32bppArgb, buffer)
            SyncLock _lock
                _rendering?.Dispose()
                _rendering = New Bitmap(frame)
                LastPaint = DateTime.UtcNow
            End SyncLock
        End Using
    End Sub
End Class
End Namespace
