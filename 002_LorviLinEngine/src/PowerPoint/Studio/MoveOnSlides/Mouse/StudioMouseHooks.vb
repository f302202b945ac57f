Imports LorviLin.Engine.PowerPoint.Studio.MoveOnSlides.Mouse
Imports LorviLin.Engine.Tools.MouseAndKeyboard.MouseHooks

Namespace PowerPoint.Studio.MoveOnSlides.Mouse
''' <summary>
''' Installs a mouse hook that scrolls the active window while the middle button is held.
''' </summary>
Public Class StudioMouseHooks

    Private ReadOnly _mouseHook As MouseHook
    Private ReadOnly _mouseScroller As MouseScroller
    Private _isMiddleButtonPressed As Boolean

    Public Sub New()
        _mouseHook = New MouseHook()
        _mouseScroller = New MouseScroller()
        _mouseHook.Hook(AddressOf OnMouseEvent)
    End Sub

    Public Sub [Clear]()
        _mouseHook.UnHook()
    End Sub

    ''' <summary>
    ''' Handle the next action to be made depending on a MouseEvent before continuing the propagation.
    ''' </summary>
    ''' <param name="mouseEvent">The event to treat.</param>
    Private Function OnMouseEvent(mouseEvent As MouseEvent) As IMouseHook.EventActions
        ' The previous position is refreshed after every event, not only drags, so the first drag
        ' move is measured from the last event.
        _mouseScroller.UpdateCurrentPosition(mouseEvent.Info.pt)

        Dim eventAction = TreatEvent(mouseEvent.Type)

        _mouseScroller.UpdatePreviousPosition()
        Return eventAction
    End Function

    ''' <summary>
    ''' Call the right treatment, depending on a MouseInputNotifications, then specifies an action to be made after
    ''' that.
    ''' </summary>
    ''' <param name="eventType"> The eventType to treat. </param>
    Private Function TreatEvent(eventType As MouseInputNotifications) As IMouseHook.EventActions
        If eventType = MouseInputNotifications.WM_MBUTTONDOWN Then
            _isMiddleButtonPressed = True
            ' Button presses and releases still reach PowerPoint; only the moves are intercepted.
            Return IMouseHook.EventActions.ContinuePropagation
        ElseIf eventType = MouseInputNotifications.WM_MBUTTONUP Then
            _isMiddleButtonPressed = False
            Return IMouseHook.EventActions.ContinuePropagation
        ElseIf eventType = MouseInputNotifications.WM_MOUSEMOVE AndAlso _isMiddleButtonPressed Then
            _mouseScroller.Scroll()
            ' Moves during a middle-button drag are not passed on once they have scrolled the
            ' view.
            Return IMouseHook.EventActions.StopPropagation
        Else
            Return IMouseHook.EventActions.ContinuePropagation
        End If
    End Function
End Class
End Namespace
