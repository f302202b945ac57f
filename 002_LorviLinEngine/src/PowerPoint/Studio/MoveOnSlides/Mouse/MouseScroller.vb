Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks

Namespace PowerPoint.Studio.MoveOnSlides.Mouse
''' <summary>
''' Turns middle-button drags into SmallScroll calls on a zoomed slide.
''' </summary>
Friend Class MouseScroller

    ''' <summary>
    ''' Mouse travel, in pixels, that equals one scroll unit.
    ''' </summary>
    Private Const NumberOfPixelsByScrollingUnit As Double = 24
    Private Const ZoomThreshold As Integer = 100

    Private _currentMousePosition As Point
    Private _previousMousePosition As Point

    ''' <summary>
    ''' The fractional units left after rounding are carried to the next event so slow drags still
    ''' scroll. Example: two 10 px moves give 0.417 (scrolls 0), then 0.833 (scrolls 1, keeps
    ''' -0.167).
    ''' </summary>
    Private _offsetRemainder As (Double, Double)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Scroll the active window of the PowerPoint application, depending on the curent and previous position of the
    ''' mouse.
    ''' </summary>
    Public Sub Scroll()
        Dim newDx = _offsetRemainder.Item1 + (_currentMousePosition.x - _previousMousePosition.x) / NumberOfPixelsByScrollingUnit
        Dim newDy = _offsetRemainder.Item2 + (_currentMousePosition.y - _previousMousePosition.y) / NumberOfPixelsByScrollingUnit

        ' CInt rounds to nearest, halves to even, so the carried remainder stays within ±0.5.
        Dim dx = CInt(newDx)
        Dim dy = CInt(newDy)
        _offsetRemainder.Item1 = newDx - dx
        _offsetRemainder.Item2 = newDy - dy

        Scroll(dx, dy)
    End Sub

    ''' <summary>
    ''' Scroll the active window of the PowerPoint application by a certain amount of scrolling units. When the
    ''' scroll changes the current slide, the vertical scroll is reverted.
    ''' </summary>
    ''' <param name="dx"> The number of scrolling units on the horizontal axis. </param>
    ''' <param name="dy"> The number of scrolling units on the vertical axis. </param>
    Private Shared Sub Scroll(dx As Integer, dy As Integer)
        Dim app = Engine.PowerPoint.Application
        Dim window = app.ActiveWindow
        Dim view = window.View

        ' The remainder has already been updated, so movement at low zoom is dropped rather than
        ' stored.
        If view.Zoom <= ZoomThreshold Then
            Return
        End If

        Dim previousSlideIndex = MoveHelper.TryGetSlideIndex(window)

        Dim leftScroll = Math.Max(dx, 0)
        Dim rightScroll = Math.Max(-dx, 0)
        Dim upScroll = Math.Max(-dy, 0)
        Dim downScroll = Math.Max(dy, 0)

        ' Positional order is Down, Up, ToRight, ToLeft. Moving the mouse up scrolls down and
        ' moving it right scrolls left, so the slide follows the pointer.
        window.SmallScroll(upScroll, downScroll, rightScroll, leftScroll)

        Dim newSlideIndex = MoveHelper.TryGetSlideIndex(window)
        If previousSlideIndex.HasValue And newSlideIndex.HasValue AndAlso previousSlideIndex <> newSlideIndex Then
            ' Swapping the counts undoes only the vertical part; horizontal scrolling is kept.
            window.SmallScroll(downScroll, upScroll)
        End If
    End Sub

    ''' <summary>
    ''' Update the current position of the mouse.
    ''' </summary>
    ''' <param name="newPosition">The new position of the mouse.</param>
    Public Sub UpdateCurrentPosition(newPosition As Point)
        _currentMousePosition = newPosition
    End Sub

    ''' <summary>
    ''' Synchronise the previous position of the mouse with it's current position.
    ''' </summary>
    Public Sub UpdatePreviousPosition()
        _previousMousePosition = _currentMousePosition
    End Sub
End Class
End Namespace
