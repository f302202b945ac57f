Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports LorviLin.Common.Logging
Imports Xilium.CefGlue

Namespace Jsto.Wpf
''' <summary>
''' A WPF control showing a Chromium page rendered off screen: CEF paints into a bitmap through
''' RenderHandler, and the control passes the mouse and the keyboard back to the page. Actions the
''' page sends to the lorvilin-jsto-com host come out as JavaScriptAction.
''' </summary>
Public Class Browser
    Inherits ContentControl
    Implements IDisposable

    Public Event JavaScriptAction(action As JavaScriptAction)

    Public Property StartUrl As String

    Private ReadOnly _view As New Image() With {.Stretch = Stretch.None, .HorizontalAlignment = HorizontalAlignment.Left, .VerticalAlignment = VerticalAlignment.Top}
    Private ReadOnly _popup As New Image() With {.Stretch = Stretch.None, .Visibility = Visibility.Collapsed}
    Private ReadOnly _popupLayer As New Canvas()
    Private _viewBitmap As WriteableBitmap
    Private _popupBitmap As WriteableBitmap
    Private _client As WpfClient
    Private _browser As CefBrowser
    ''' <summary>
    ''' Read by CEF on its own threads, so the size is kept here rather than read from the control.
    ''' </summary>
    Private _viewWidth As Integer = 1
    Private _viewHeight As Integer = 1

    Public Sub New()
        Dim grid As New Grid()
        _popupLayer.Children.Add(_popup)
        grid.Children.Add(_view)
        grid.Children.Add(_popupLayer)
        Content = grid
        Focusable = True
        AddHandler Loaded, AddressOf OnLoaded
        AddHandler SizeChanged, AddressOf OnSizeChanged
    End Sub

    Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
        If _client IsNot Nothing Then Return
        ChromiumRuntime.Initialize()
        Dim windowInfo = CefWindowInfo.Create()
        Dim hwndSource = TryCast(PresentationSource.FromVisual(Me), HwndSource)
        windowInfo.SetAsWindowless(If(hwndSource?.Handle, IntPtr.Zero), True)
        _client = New WpfClient(Me)
        Dim settings As New CefBrowserSettings With {
            .AcceptLanguageList = $"{LorviLin.Common.Language.LangManager.LorviLinUICulture},en-US,en",
            .BackgroundColor = New CefColor(255, 255, 255, 255)
        }
        CefBrowserHost.CreateBrowser(windowInfo, _client, settings, StartUrl)
    End Sub

    Private Sub OnSizeChanged(sender As Object, e As SizeChangedEventArgs)
        _viewWidth = Math.Max(1, CInt(e.NewSize.Width))
        _viewHeight = Math.Max(1, CInt(e.NewSize.Height))
        _browser?.GetHost().WasResized()
    End Sub

    Friend Sub HandleAfterCreated(createdBrowser As CefBrowser)
        _browser = createdBrowser
        Jsto.Handlers.ComSchemeHandlerFactory.EmitterDictionary(createdBrowser.Identifier) = Sub(action) RaiseEvent JavaScriptAction(action)
        _browser.GetHost().WasResized()
    End Sub

    Public Sub NavigateTo(url As String)
        StartUrl = url
        _browser?.GetMainFrame().LoadUrl(url)
    End Sub

    Public Sub Refresh()
        _browser?.Reload()
    End Sub

    Public Sub ExecuteJavaScript(code As String, Optional url As String = Nothing, Optional line As Integer = 0)
        ' Scripts sent before the browser exists are dropped, as the page is not there to run them.
        _browser?.GetMainFrame().ExecuteJavaScript(code, url, line)
    End Sub

    Friend Sub GetViewRect(ByRef rect As CefRectangle)
        rect = New CefRectangle(0, 0, _viewWidth, _viewHeight)
    End Sub

    Friend Sub GetScreenPoint(viewX As Integer, viewY As Integer, ByRef screenX As Integer, ByRef screenY As Integer)
        Dim screenPoint As Point
        Dispatcher.Invoke(Sub() screenPoint = PointToScreen(New Point(viewX, viewY)))
        screenX = CInt(screenPoint.X)
        screenY = CInt(screenPoint.Y)
    End Sub

    Friend Sub OnPopupShow(show As Boolean)
        Dispatcher.InvokeAsync(Sub() _popup.Visibility = If(show, Visibility.Visible, Visibility.Collapsed))
    End Sub

    Friend Sub OnPopupSize(rect As CefRectangle)
        Dispatcher.InvokeAsync(Sub()
                                   Canvas.SetLeft(_popup, rect.X)
                                   Canvas.SetTop(_popup, rect.Y)
                               End Sub)
    End Sub

    Friend Sub HandleViewPaint(dirtyRects As CefRectangle(), buffer As IntPtr, width As Integer, height As Integer)
        ' Invoke, not InvokeAsync: CEF owns the buffer only for the length of this call.
        Dispatcher.Invoke(Sub() _viewBitmap = Paint(_view, _viewBitmap, buffer, width, height))
    End Sub

    Friend Sub HandlePopupPaint(width As Integer, height As Integer, dirtyRects As CefRectangle(), buffer As IntPtr)
        Dispatcher.Invoke(Sub() _popupBitmap = Paint(_popup, _popupBitmap, buffer, width, height))
    End Sub

    ''' <summary>
    ''' Copies a BGRA frame into the image's bitmap, making a new bitmap when the size changed.
    ''' </summary>
    Private Shared Function Paint(target As Image, bitmap As WriteableBitmap, buffer As IntPtr, width As Integer, height As Integer) As WriteableBitmap
        If bitmap Is Nothing OrElse bitmap.PixelWidth <> width OrElse bitmap.PixelHeight <> height Then
            bitmap = New WriteableBitmap(width, height, 96, 96, PixelFormats.Bgra32, Nothing)
            target.Source = bitmap
        End If
        bitmap.WritePixels(New Int32Rect(0, 0, width, height), buffer, width * height * 4, width * 4)
        Return bitmap
    End Function

    Private Function MouseEventAt(e As MouseEventArgs) As CefMouseEvent
        Dim position = e.GetPosition(Me)
        Return New CefMouseEvent(CInt(position.X), CInt(position.Y), CefEventFlags.None)
    End Function

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        _browser?.GetHost().SendMouseMoveEvent(MouseEventAt(e), False)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As MouseEventArgs)
        MyBase.OnMouseLeave(e)
        _browser?.GetHost().SendMouseMoveEvent(MouseEventAt(e), True)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseButtonEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        _browser?.GetHost().SendMouseClickEvent(MouseEventAt(e), ToCefButton(e.ChangedButton), False, e.ClickCount)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseButtonEventArgs)
        MyBase.OnMouseUp(e)
        _browser?.GetHost().SendMouseClickEvent(MouseEventAt(e), ToCefButton(e.ChangedButton), True, 1)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
        MyBase.OnMouseWheel(e)
        _browser?.GetHost().SendMouseWheelEvent(MouseEventAt(e), 0, e.Delta)
    End Sub

    Private Shared Function ToCefButton(button As MouseButton) As CefMouseButtonType
        Select Case button
            Case MouseButton.Right
                Return CefMouseButtonType.Right
            Case MouseButton.Middle
                Return CefMouseButtonType.Middle
            Case Else
                Return CefMouseButtonType.Left
        End Select
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        SendKey(CefKeyEventType.RawKeyDown, e)
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        SendKey(CefKeyEventType.KeyUp, e)
    End Sub

    Private Sub SendKey(type As CefKeyEventType, e As KeyEventArgs)
        _browser?.GetHost().SendKeyEvent(New CefKeyEvent With {.EventType = type, .WindowsKeyCode = KeyInterop.VirtualKeyFromKey(e.Key)})
    End Sub

    Protected Overrides Sub OnTextInput(e As TextCompositionEventArgs)
        MyBase.OnTextInput(e)
        For Each character In e.Text
            _browser?.GetHost().SendKeyEvent(New CefKeyEvent With {.EventType = CefKeyEventType.Char, .Character = character, .WindowsKeyCode = AscW(character)})
        Next
        e.Handled = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _browser Is Nothing Then Return
        Dim closing = _browser
        _browser = Nothing
        Jsto.Handlers.ComSchemeHandlerFactory.EmitterDictionary.Remove(closing.Identifier)
        Try
            closing.GetHost().CloseBrowser(True)
        Catch ex As Exception
            Log.Warning("Could not close the off-screen browser", ex)
        End Try
    End Sub
End Class
End Namespace
