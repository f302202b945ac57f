Imports System.Windows.Forms
Imports LorviLin.Engine.Tools.MouseAndKeyboard

Namespace Excel.Hooks

    Public Class KeyboardHook
        Inherits LorviLin.Engine.Tools.MouseAndKeyboard.Hooks

        Private ReadOnly _ignore As IntPtr

        Public Event KeyPressed(key As Keys)

        Public Sub New()
            MyBase.New(WindowsHook.WH_KEYBOARD)
            _ignore = New IntPtr(0)
            ' Set before Hook() so the hook has a callback when it is installed.
            Userproc = New HookProcDelegate(AddressOf KeyHook)
            Hook()
        End Sub

        ''' <summary>
        ''' Events keep firing until this removes the hook.
        ''' </summary>
        Public Sub Clear()
            UnHook()
        End Sub

        Private Function KeyHook(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
            ' For WH_KEYBOARD, wParam carries the virtual-key code.
            Dim key = CType(CInt(wParam), Keys)
            RaiseEvent KeyPressed(key)
            Return _ignore
        End Function

    End Class

End Namespace
