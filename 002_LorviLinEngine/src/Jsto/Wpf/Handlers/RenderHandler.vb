' Implements CEF off-screen rendering for a WPF Browser control by forwarding every geometry query
' and paint callback to that owner. CEF asks for the view rectangle and for screen coordinates,
' then delivers separate pixel buffers for the page view and for popups such as dropdowns. Cursor
' changes are applied to the owner on the main thread.
Imports System.Windows.Input
Imports System.Windows.Interop
Imports Microsoft.Win32.SafeHandles
Imports LorviLin.Common.Logging
Imports Xilium.CefGlue

Namespace Jsto.Wpf.Handlers
Friend NotInheritable Class RenderHandler
    Inherits CefRenderHandler
    Private ReadOnly _owner As Browser

    Public Sub New(owner As Browser)
        ' Required, because every callback dereferences the owner.
        If owner Is Nothing Then Throw New ArgumentNullException(NameOf(owner))
        _owner = owner
    End Sub

    Protected Overrides Function GetAccessibilityHandler() As CefAccessibilityHandler
        Return Nothing
    End Function

    ''' <summary>
    ''' Reports the view rectangle as the root screen rectangle too.
    ''' </summary>
    Protected Overrides Function GetRootScreenRect(browser As CefBrowser, ByRef rect As CefRectangle) As Boolean
        _owner.GetViewRect(rect)
        Return True
    End Function

    Protected Overrides Sub GetViewRect(browser As CefBrowser, ByRef rect As CefRectangle)
        _owner.GetViewRect(rect)
    End Sub

    Protected Overrides Function GetScreenPoint(browser As CefBrowser, viewX As Integer, viewY As Integer, ByRef screenX As Integer, ByRef screenY As Integer) As Boolean
        _owner.GetScreenPoint(viewX, viewY, screenX, screenY)
        Return True
    End Function

    ''' <summary>
    ''' Returning False leaves CEF on its default screen information.
    ''' </summary>
    Protected Overrides Function GetScreenInfo(browser As CefBrowser, screenInfo As CefScreenInfo) As Boolean
        Return False
    End Function

    Protected Overrides Sub OnPopupShow(browser As CefBrowser, show As Boolean)
        _owner.OnPopupShow(show)
    End Sub

    Protected Overrides Sub OnPopupSize(browser As CefBrowser, rect As CefRectangle)
        _owner.OnPopupSize(rect)
    End Sub

    ''' <summary>
    ''' Shared-texture frames are ignored; only OnPaint buffers are drawn.
    ''' </summary>
    Protected Overrides Sub OnAcceleratedPaint(browser As CefBrowser, type As CefPaintElementType, dirtyRects As CefRectangle(), sharedHandle As IntPtr)
    End Sub

    Protected Overrides Sub OnPaint(browser As CefBrowser, type As CefPaintElementType, dirtyRects As CefRectangle(), buffer As IntPtr, width As Integer, height As Integer)
        ' View frames and popup frames go to different owner methods, whose parameter orders
        ' differ. Other element types are dropped.
        If type = CefPaintElementType.View Then
            _owner.HandleViewPaint(dirtyRects, buffer, width, height)
        ElseIf type = CefPaintElementType.Popup Then
            _owner.HandlePopupPaint(width, height, dirtyRects, buffer)
        End If
    End Sub

    Protected Overrides Sub OnCursorChange(browser As CefBrowser, cursorHandle As IntPtr, type As CefCursorType, customCursorInfo As CefCursorInfo)
        ' Runs synchronously on the main dispatcher. The handle is wrapped with ownsHandle False,
        ' so the wrapper does not close CEF's cursor handle.
        Engine.Instance.MainThreadDispatcher.Invoke(New Action(Sub()
                                                                   Dim cursor = CursorInteropHelper.Create(New SafeFileHandle(cursorHandle, False))
                                                                   _owner.Cursor = cursor
                                                               End Sub))
    End Sub

    Protected Overrides Sub OnScrollOffsetChanged(browser As CefBrowser, x As Double, y As Double)
    End Sub

    Protected Overrides Sub OnImeCompositionRangeChanged(browser As CefBrowser, selectedRange As CefRange, characterBounds As CefRectangle())
    End Sub
End Class
End Namespace
