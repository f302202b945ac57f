Imports System.Runtime.InteropServices

Namespace Tools.WindowsAPI
    ''' <summary>
    ''' The Win32 window, monitor, focus and accessibility calls the engine makes.
    ''' </summary>
    Public NotInheritable Class NativeAPI
        Public Const EVENT_OBJECT_FOCUS As UInteger = &H8005UI
        Public Const WINEVENT_OUTOFCONTEXT As UInteger = 0UI

        Private Const WM_GETMINMAXINFO As Integer = &H24
        Private Const MONITOR_DEFAULTTONEAREST As Integer = 2
        Private Const SW_SHOWNOACTIVATE As Integer = 4
        Private Const SW_RESTORE As Integer = 9
        Private Const HWND_TOPMOST As Integer = -1
        Private Const SWP_NOACTIVATE As Integer = &H10

        Private Sub New()
        End Sub

        Public Enum PlacementOptions
            SW_HIDE = 0
            SW_SHOWNORMAL = 1
            SW_SHOWMINIMIZED = 2
            SW_SHOWMAXIMIZED = 3
            SW_SHOWNOACTIVATE = 4
            SW_SHOW = 5
            SW_MINIMIZE = 6
            SW_RESTORE = 9
        End Enum

        <StructLayout(LayoutKind.Sequential)>
        Public Structure RECT
            Public left As Integer
            Public top As Integer
            Public right As Integer
            Public bottom As Integer
        End Structure

        ''' <summary>A rectangle held by its corner and size.</summary>
        Public Structure RECT2
            Public X As Integer
            Public Y As Integer
            Public Width As Integer
            Public Height As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure MONITORINFO
            Public cbSize As Integer
            Public rcMonitor As RECT
            Public rcWork As RECT
            Public dwFlags As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Private Structure POINT
            Public x As Integer
            Public y As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Private Structure MINMAXINFO
            Public ptReserved As POINT
            Public ptMaxSize As POINT
            Public ptMaxPosition As POINT
            Public ptMinTrackSize As POINT
            Public ptMaxTrackSize As POINT
        End Structure

        ''' <summary>
        ''' Brings a window to the foreground; False when Windows refuses or the call fails.
        ''' </summary>
        Public Shared Function TrySetForeGroundWindow(hWnd As IntPtr) As Boolean
            Try
                Return SetForegroundWindow(hWnd)
            Catch ex As Exception
                LorviLin.Common.Logging.Log.Warning($"Could not bring window {hWnd} to the foreground: {ex.Message}")
                Return False
            End Try
        End Function

        ''' <summary>Restores a minimized window, leaves any other as it is.</summary>
        Public Shared Sub ExpandIfMinimized(hWnd As IntPtr)
            If IsIconic(hWnd) Then ShowWindow(hWnd, SW_RESTORE)
        End Sub

        Public Shared Sub WindowAction(hWnd As Integer, action As PlacementOptions)
            ShowWindow(New IntPtr(hWnd), action)
        End Sub

        ''' <summary>Shows a form above all windows without taking the focus.</summary>
        Public Shared Sub ShowInactiveTopmost(form As Form)
            ShowWindow(form.Handle, SW_SHOWNOACTIVATE)
            SetWindowPos(form.Handle, HWND_TOPMOST, form.Left, form.Top, form.Width, form.Height, SWP_NOACTIVATE)
        End Sub

        Public Shared Function GetMonitorInfo(hMonitor As IntPtr, ByRef info As MONITORINFO) As Boolean
            info.cbSize = Marshal.SizeOf(GetType(MONITORINFO))
            Return NativeGetMonitorInfo(hMonitor, info)
        End Function

        ''' <summary>
        ''' Window hook that keeps a maximized borderless window inside the work area of its monitor.
        ''' </summary>
        Public Shared Function WindowProc(hwnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr, ByRef handled As Boolean) As IntPtr
            If msg = WM_GETMINMAXINFO Then
                Dim monitor As IntPtr = MonitorFromWindow(hwnd, MONITOR_DEFAULTTONEAREST)
                Dim info As New MONITORINFO
                If monitor <> IntPtr.Zero AndAlso GetMonitorInfo(monitor, info) Then
                    Dim minMax = CType(Marshal.PtrToStructure(lParam, GetType(MINMAXINFO)), MINMAXINFO)
                    minMax.ptMaxPosition.x = Math.Abs(info.rcWork.left - info.rcMonitor.left)
                    minMax.ptMaxPosition.y = Math.Abs(info.rcWork.top - info.rcMonitor.top)
                    minMax.ptMaxSize.x = Math.Abs(info.rcWork.right - info.rcWork.left)
                    minMax.ptMaxSize.y = Math.Abs(info.rcWork.bottom - info.rcWork.top)
                    Marshal.StructureToPtr(minMax, lParam, True)
                    handled = True
                End If
            End If
            Return IntPtr.Zero
        End Function

        <DllImport("user32.dll")>
        Private Shared Function SetForegroundWindow(hWnd As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function IsIconic(hWnd As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll")>
        Private Shared Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="GetMonitorInfo")>
        Private Shared Function NativeGetMonitorInfo(hMonitor As IntPtr, ByRef lpmi As MONITORINFO) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As Integer, x As Integer, y As Integer, cx As Integer, cy As Integer, uFlags As Integer) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SetWindowPos(hWnd As Integer, hWndInsertAfter As Integer, x As Integer, y As Integer, cx As Integer, cy As Integer, uFlags As Integer) As Boolean
        End Function

        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, <MarshalAs(UnmanagedType.LPWStr)> lParam As String) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SetFocus(hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function MoveWindow(hWnd As IntPtr, x As Integer, y As Integer, nWidth As Integer, nHeight As Integer, bRepaint As Boolean) As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function MonitorFromWindow(hwnd As IntPtr, dwFlags As Integer) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function GetForegroundWindow() As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function ReleaseCapture() As Boolean
        End Function

        <DllImport("user32.dll")>
        Public Shared Function SetWinEventHook(eventMin As UInteger, eventMax As UInteger, hmodWinEventProc As IntPtr,
                                               <MarshalAs(UnmanagedType.FunctionPtr)> lpfnWinEventProc As [Delegate],
                                               idProcess As UInteger, idThread As UInteger, dwFlags As UInteger) As IntPtr
        End Function

        <DllImport("user32.dll")>
        Public Shared Function UnhookWinEvent(hWinEventHook As IntPtr) As Boolean
        End Function

        <DllImport("oleacc.dll")>
        Public Shared Function AccessibleChildren(<MarshalAs(UnmanagedType.Interface)> paccContainer As Object, iChildStart As Integer, cChildren As Integer,
                                                  <[Out], MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=2)> rgvarChildren As Object(),
                                                  ByRef pcObtained As Integer) As Integer
        End Function

        <DllImport("oleacc.dll")>
        Public Shared Function AccessibleObjectFromEvent(hwnd As IntPtr, dwObjectID As UInteger, dwChildID As UInteger,
                                                         <MarshalAs(UnmanagedType.Interface)> ByRef ppacc As Object,
                                                         ByRef pvarChild As Object) As Integer
        End Function
    End Class
End Namespace
