' Reads the current Ctrl, Shift and left Alt state through user32 GetKeyState, which reflects the
' calling thread's keyboard state. Caps Lock's toggle state is read through the WPF Keyboard class
' instead.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Input

Namespace Tools.MouseAndKeyboard
    Public Class KeyboardKeyState

        ''' <summary>
        ''' GetKeyState's Short result is widened to Integer with its sign. For example, a pressed
        ''' key gives &amp;HFF80, which becomes &amp;HFFFFFF80 and ANDs to &amp;HF0000000, so the
        ''' result is True. An up key gives 0 or 1, which ANDs to 0, so the result is False.
        ''' </summary>
        Const KeyStateMask As Integer = &HF0000000 'we only want the high-order bit

        <DllImport("user32.dll")>
        Private Shared Function GetKeyState(nVirtKey As Integer) As Short
        End Function

        Public Shared ReadOnly Property IsCtrlDown As Boolean
            Get
                Return Convert.ToBoolean(GetKeyState(CType(Keys.ControlKey, Integer)) And KeyStateMask)
            End Get
        End Property

        Public Shared ReadOnly Property IsShiftDown As Boolean
            Get
                Return Convert.ToBoolean(GetKeyState(CType(Keys.ShiftKey, Integer)) And KeyStateMask)
            End Get
        End Property

        Public Shared ReadOnly Property IsLeftAltDown As Boolean
            Get
                Return Convert.ToBoolean(GetKeyState(CType(Keys.LMenu, Integer)) And KeyStateMask)
            End Get
        End Property

        Public Shared ReadOnly Property IsCapsLockOn As Boolean
            Get
                ' Caps Lock asks for the toggle state rather than whether the key is held, so it
                ' stays True after the key is released.
                Return Keyboard.IsKeyToggled(Key.CapsLock)
            End Get
        End Property
    End Class
End Namespace
