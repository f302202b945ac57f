' Installs a WH_MOUSE hook and turns each callback into a MouseEvent. That event goes to the
' single handler supplied to Hook, and the handler's answer is translated into the hook's return
' value. Hook(handler) has to be called before messages can arrive, because HookProc invokes the
' stored handler without checking it.
Imports System.ComponentModel

Namespace Tools.MouseAndKeyboard.MouseHooks
    Friend Class MouseHook
        Inherits Hooks
        Implements IMouseHook

        ''' <summary>
        ''' Each call to Hook replaces this handler, so only the most recent one is called.
        ''' </summary>
        Private _handler As IMouseHook.OnMouseEvent

        Private Shared ReadOnly Ignore As IntPtr = New IntPtr(0)
        Private Shared ReadOnly StopPropagation As IntPtr = New IntPtr(1)

        Public Sub New()
            MyBase.New(WindowsHook.WH_MOUSE)
            Userproc = AddressOf HookProc
        End Sub

        Public Overloads Sub Hook(handler As IMouseHook.OnMouseEvent) Implements IMouseHook.Hook
            _handler = handler
            Hook()
        End Sub

        Public Sub UnHook() Implements IMouseHook.UnHook
            MyBase.UnHook()
        End Sub

        Private Function HookProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
            ' currentEvent is Nothing when the arguments cannot be converted, and the handler
            ' still receives it.
            Dim currentEvent As MouseEvent = MouseEvent.From(wParam, lParam)
            Dim action As IMouseHook.EventActions = _handler.Invoke(currentEvent)
            Return ActionToLresult(action)
        End Function

        Private Shared Function ActionToLresult(action As IMouseHook.EventActions) As IntPtr
            Select Case action
                Case IMouseHook.EventActions.ContinuePropagation
                    Return Ignore
                Case IMouseHook.EventActions.StopPropagation
                    Return StopPropagation
                Case Else
                    ' Only the two known actions map to a result, so any other enum value throws
                    ' inside the hook callback.
                    Throw New InvalidEnumArgumentException("action", CInt(action), GetType(IMouseHook.EventActions))
            End Select
        End Function
    End Class
End Namespace
