Imports System.Runtime.InteropServices

Namespace Tools.WindowsAPI
    ''' <summary>
    ''' Win32 window queries that hand back managed shapes.
    ''' </summary>
    Public NotInheritable Class NativeApiWrapper

        Private Sub New()
        End Sub

        ''' <summary>The window's bounds on the screen, in physical pixels.</summary>
        Public Shared Function GetWindowRectangle(windowHandle As IntPtr) As NativeAPI.RECT2
            Dim bounds As NativeAPI.RECT
            If Not GetWindowRect(windowHandle, bounds) Then
                Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
            End If
            Return New NativeAPI.RECT2 With {.X = bounds.left, .Y = bounds.top, .Width = bounds.right - bounds.left, .Height = bounds.bottom - bounds.top}
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Private Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As NativeAPI.RECT) As Boolean
        End Function
    End Class
End Namespace
