Imports System.Runtime.InteropServices

Namespace Tools.MouseAndKeyboard
    ''' <summary>
    ''' Base of the thread hooks: installs a Windows hook of the given type on the calling thread and
    ''' hands each call to Userproc. Userproc returns 0 to pass the message on to the next hook, any
    ''' other value to stop it.
    ''' </summary>
    Public MustInherit Class Hooks

        Public Delegate Function HookProcDelegate(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr

        ''' <summary>Set by the subclass before Hook() is called.</summary>
        Protected Userproc As HookProcDelegate

        Private ReadOnly _hookType As WindowsHook
        ' Kept on the instance so the delegate handed to Windows is not collected while hooked.
        Private ReadOnly _coreProc As HookProcDelegate
        Private _hookHandle As IntPtr = IntPtr.Zero

        Protected Sub New(hookType As WindowsHook)
            _hookType = hookType
            _coreProc = AddressOf CoreHookProc
        End Sub

        Public ReadOnly Property IsHooked As Boolean
            Get
                Return _hookHandle <> IntPtr.Zero
            End Get
        End Property

        Public Sub Hook()
            If IsHooked Then Return
            _hookHandle = SetWindowsHookEx(_hookType, _coreProc, IntPtr.Zero, GetCurrentThreadId())
        End Sub

        Public Sub UnHook()
            If Not IsHooked Then Return
            UnhookWindowsHookEx(_hookHandle)
            _hookHandle = IntPtr.Zero
        End Sub

        Private Function CoreHookProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
            ' A negative code must be passed on untouched.
            If nCode >= 0 AndAlso Userproc IsNot Nothing Then
                Dim result As IntPtr = Userproc(nCode, wParam, lParam)
                If result <> IntPtr.Zero Then Return result
            End If
            Return CallNextHookEx(_hookHandle, nCode, wParam, lParam)
        End Function

        <DllImport("kernel32.dll")>
        Public Shared Function GetCurrentThreadId() As Integer
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Private Shared Function SetWindowsHookEx(idHook As WindowsHook, lpfn As HookProcDelegate, hMod As IntPtr, dwThreadId As Integer) As IntPtr
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Private Shared Function UnhookWindowsHookEx(hhk As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function CallNextHookEx(hhk As IntPtr, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        End Function
    End Class
End Namespace
