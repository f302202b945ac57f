' Installs a keyboard hook on construction and removes it in Clear. While Ctrl and left Alt are
' held without Shift, arrow keys are passed to KeyboardMoveHelper, and keys it handles are kept
' from reaching PowerPoint.
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Studio.MoveOnSlides.Keyboard
Imports LorviLin.Engine.Tools.MouseAndKeyboard

Namespace PowerPoint.Studio.MoveOnSlides.Keyboard
Public Class StudioKeyboardHooks
    Inherits Hooks

    Private ReadOnly _ignore As IntPtr = New IntPtr(0)
    Private ReadOnly _stopPropagation As IntPtr = New IntPtr(1)

    Public Sub New()
        MyBase.New(WindowsHook.WH_KEYBOARD)
        Me.Userproc = AddressOf KeyBoardHook
        Me.Hook()
    End Sub

    Public Sub [Clear]()
        UnHook()
    End Sub

    Private Function KeyBoardHook(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr

        ' For a WH_KEYBOARD hook, wParam carries the virtual-key code, so it maps straight onto
        ' Keys.
        Dim key = CType(wParam, System.Windows.Forms.Keys)

        If IsCtrlAltDown() AndAlso KeyboardMoveHelper.Move(key) Then
            Return _stopPropagation
        End If

        Return _ignore
    End Function

    Private Shared Function IsCtrlAltDown() As Boolean
        Return KeyboardKeyState.IsCtrlDown AndAlso Not KeyboardKeyState.IsShiftDown AndAlso
               KeyboardKeyState.IsLeftAltDown
    End Function
End Class
End Namespace
