' Installs a Windows mouse hook that reports left-button presses on native controls to
' NativeButtonTracker for usage statistics. While tracking is on, each hook callback builds a
' MouseEvent and ignores anything other than a left-button press or a repeat of the last tracked
' event. It then looks up the accessible object under the cursor and passes it on. The tracking
' flag and the last event are shared fields, so ExecutionWithoutTracking suspends tracking for
' every instance while its action runs. Clear removes the hook.
Imports LorviLin.Common.Logging

Imports LorviLin.Engine.Tools.MouseAndKeyboard


Namespace Tools.Statistics.Tracking
Public Class StatsMouseHook
    Inherits Hooks

    Private Shared _lastTrackedMouseEvent As MouseHooks.MouseEvent
    Private Shared _shouldBeTracked As Boolean

    Public Sub New()
        MyBase.New(WindowsHook.WH_MOUSE)
        Userproc = AddressOf MouseHook
        ' Tracking is switched on before Hook installs the callback.
        _shouldBeTracked = True
        Hook()
    End Sub

    Public Sub Clear()
        UnHook()
    End Sub
    Public Shared Sub ExecutionWithoutTracking(action As Action)
        Try
            _shouldBeTracked = False
            action.Invoke()
        Finally
            ' The flag is reset to True even if the action throws. A nested call therefore turns
            ' tracking back on while the outer action is still running.
            _shouldBeTracked = True
        End Try
    End Sub

    Private Shared Function MouseHook(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If _shouldBeTracked Then
            HandleMouseEvent(wParam, lParam)
        End If
        Return New IntPtr(0)
    End Function

    Private Shared Sub HandleMouseEvent(wParam As IntPtr, lparam As IntPtr)
        Dim mouseEvent As MouseHooks.MouseEvent = MouseHooks.MouseEvent.From(wParam, lparam)

        Try
            ' Repeats are only compared with the last tracked event, and that event is updated
            ' only after a successful track, so a click skipped for lack of an accessible object
            ' is not remembered.
            If Not IsLeftClick(mouseEvent.Type) OrElse IsDuplicatedEvent(mouseEvent) Then
                Exit Sub
            End If

            Dim accessibleObject As ManagedWinapi.Accessibility.SystemAccessibleObject =
                    TryGetAccessibleObjectFromPoint(mouseEvent.Info.pt)
            If accessibleObject Is Nothing Then
                Exit Sub
            End If

            NativeButtonTracker.TrackLeftClick(accessibleObject)
            UpdateLastTrackedMouseEvent(mouseEvent)
        Catch ex As Exception
            Log.Error("could not track mouse click", ex, "HandleMouseEvent")
            'We do not throw the exception to avoid impacting user ability to use Excel
        End Try
    End Sub

    Private Shared Function IsLeftClick(mouseEventInfo As MouseHooks.MouseInputNotifications) As Boolean
        Return mouseEventInfo = MouseHooks.MouseInputNotifications.WM_LBUTTONDOWN
    End Function

    Private Shared Function IsDuplicatedEvent(mouseEvent As MouseHooks.MouseEvent) As Boolean
        Return mouseEvent.IsDuplicateOf(_lastTrackedMouseEvent)
    End Function

    Private Shared Sub UpdateLastTrackedMouseEvent(mouseEvent As MouseHooks.MouseEvent)
        _lastTrackedMouseEvent = mouseEvent
    End Sub

    <DebuggerNonUserCode>
    Private Shared Function TryGetAccessibleObjectFromPoint(
            point As MouseHooks.Point) As ManagedWinapi.Accessibility.SystemAccessibleObject
        ' Any failure gives Nothing, and HandleMouseEvent then ignores the click.
        Try
            Return ManagedWinapi.Accessibility.SystemAccessibleObject.FromPoint(point.x, point.y)
        Catch
            Return Nothing 'may happen if WHAT is clicked is no Window (example: clicking on Excel 2016 tooltip)
        End Try
    End Function
End Class
End Namespace
