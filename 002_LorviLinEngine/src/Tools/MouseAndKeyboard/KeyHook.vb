' Watches keyboard messages through a Windows WH_KEYBOARD hook and raises KeyPressed only when one
' chosen key goes down. Subscribers can set cancel to True to stop that keystroke from passing on.
Imports System.Windows.Forms

Namespace Tools.MouseAndKeyboard
    Public Class KeyHook
        Inherits Hooks

        Private ReadOnly _ignore As IntPtr = New IntPtr(0)
        Private ReadOnly _stopPropagation As IntPtr = New IntPtr(1)

        Private ReadOnly _key As Keys

        Public Event KeyPressed(ByRef cancel As Boolean)

        Public Sub New(ByVal key As Keys)
            MyBase.New(WindowsHook.WH_KEYBOARD)
            Me.Userproc = AddressOf HookProc

            _key = key
        End Sub

        Private Function HookProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
            ' For a WH_KEYBOARD hook, wParam carries the virtual-key code, so it maps straight
            ' onto a Keys value.
            Dim activeKey As Keys = CType(CInt(wParam), Windows.Forms.Keys)
            If activeKey <> _key Then
                Return _ignore
            End If

            ' Bit 31 of lParam is the transition state and bit 30 is the previous key state. Both
            ' are zero only when the key is going down and was up before, so key-up and
            ' auto-repeat messages are ignored.
            Dim alt_shift_or_ctrl_pressed As Boolean = (lParam.ToInt64() And &H80000000) = 0 AndAlso (lParam.ToInt64() And &H40000000) = 0
            If Not alt_shift_or_ctrl_pressed Then
                Return _ignore
            End If
            Dim cancel As Boolean = False

            RaiseEvent KeyPressed(cancel)
            If cancel Then Return _stopPropagation
            Return _ignore
        End Function

    End Class
End Namespace
