Imports System.Drawing
Imports System.Threading
Imports LorviLin.Common.Encoders
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.JstoV2.Exceptions
Imports LorviLin.Engine.JstoV2.Model
Imports LorviLin.Engine.JstoV2.Screenshot.Interface
Imports LorviLin.Engine.PowerBi.Exceptions
Imports LorviLin.Engine.PowerBiV2.Model
Imports VisualStateChanges = LorviLin.Engine.PowerBi.Model.VisualStateChanges

Namespace PowerBiV2.Command
    ''' <summary>
    ''' One capture on the screenshot page: the page loads the visual, sizes the browser for it,
    ''' reports where it sits (its green background) and when it is rendered, and the picture of that
    ''' area is taken at the quality zoom of the settings. The visual's offset is kept for the next
    ''' command.
    ''' </summary>
    Friend Class ScreenshotCommand
        Private Shared ReadOnly GreenBackground As Color = Color.FromArgb(255, 0, 255, 0)

        Private ReadOnly _browser As IOffscreenBrowser
        Private ReadOnly _params As ScreenshotPayload
        Private ReadOnly _pageLoaded As Func(Of Task)
        Private ReadOnly _rendered As New TaskCompletionSource(Of VisualStateChanges)()
        Private _offset As Point
        Private _size As Size

        Public Sub New(browser As IOffscreenBrowser, params As ScreenshotPayload, offset As Point, pageLoaded As Func(Of Task))
            _browser = browser
            _params = params
            _offset = offset
            _pageLoaded = pageLoaded
        End Sub

        Public Async Function ActionHandler(action As JavaScriptActionDto) As Task(Of Object)
            Select Case action.Type
                Case "@screenshot/SCREENSHOT_AVAILABLE"
                    _rendered.TrySetResult(action.DecodePayload(Of VisualStateChanges)())
                Case "@screenshot/SCREENSHOT_ERROR"
                    _rendered.TrySetException(GetExceptionFromScreenshotError(action.DecodePayload(Of String)()))
                Case "@screenshot/SET_BROWSER_SIZE"
                    Dim pageSize = action.DecodePayload(Of PageSize)()
                    _size = New Size(pageSize.Width, pageSize.Height)
                    _browser.Resize(_size)
                Case "@screenshot/GET_VISUAL_OFFSET"
                    _offset = Await FindVisualOffsetAsync()
                    Return New With {.X = _offset.X, .Y = _offset.Y}
            End Select
            Return Nothing
        End Function

        Public Async Function RunAsync(token As CancellationToken) As Task(Of (ScreenshotResult, Point))
            Await _pageLoaded()
            Dim zoom = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PowerBIQuality
            _browser.SetZoomFactor(zoom)
            Dim json = JavaScriptSerializer.SerializeToJavaScriptJson(_params)
            _browser.ExecuteJavaScript($"load(""{Base64Encoder.UrlSafeEncode(System.Text.Encoding.UTF8.GetBytes(json))}"")")

            Dim stateChanges As VisualStateChanges
            Using token.Register(Sub() _rendered.TrySetCanceled())
                stateChanges = Await _rendered.Task
            End Using
            Dim area As New RectangleF(_offset.X * zoom, _offset.Y * zoom, _size.Width * zoom, _size.Height * zoom)
            Dim bitmap = Await _browser.GetScreenshotAsync(area)
            Return (New ScreenshotResult(bitmap, zoom, stateChanges), _offset)
        End Function

        ''' <summary>
        ''' The first green pixel down the middle column and along the middle row, in page units.
        ''' </summary>
        Private Async Function FindVisualOffsetAsync() As Task(Of Point)
            Using page = Await _browser.GetScreenshotAsync()
                Dim top = 0
                While top < page.Height AndAlso Not page.GetPixel(page.Width \ 2, top).Equals(GreenBackground)
                    top += 1
                End While
                Dim left = 0
                While left < page.Width AndAlso Not page.GetPixel(left, page.Height \ 2).Equals(GreenBackground)
                    left += 1
                End While
                Dim zoom = Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.PowerBIQuality
                Return New Point(CInt(left / zoom), CInt(top / zoom))
            End Using
        End Function

        Private Shared Function GetExceptionFromScreenshotError(screenshotError As String) As Exception
            Select Case screenshotError
                Case "VISUAL_NOT_FOUND"
                    Return New VisualNotFoundException()
                Case "PAGE_NOT_FOUND"
                    Return New PageNotFoundException()
                Case "INACCESSIBLE_REPORT"
                    Return New InaccessibleReportException()
                Case "INAPPLICABLE_BOOKMARK"
                    Return New InapplicableBookmarkException()
                Case Else
                    Return New RenderingException(screenshotError)
            End Select
        End Function
    End Class
End Namespace
