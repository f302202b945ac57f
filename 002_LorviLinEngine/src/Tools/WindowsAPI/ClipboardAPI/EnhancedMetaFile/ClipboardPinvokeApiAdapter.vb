Imports System.Runtime.InteropServices

Namespace Tools.WindowsAPI.ClipboardAPI.EnhancedMetaFile
    ''' <summary>
    ''' The Win32 clipboard, opened for this object's lifetime and closed when it is disposed.
    ''' Formats are the Win32 clipboard format numbers (14 = enhanced metafile).
    ''' </summary>
    Public Class ClipboardPinvokeApiAdapter
        Implements IDisposable

        Public Sub New()
            IsOpen = OpenClipboard(IntPtr.Zero)
        End Sub

        Public ReadOnly Property IsOpen As Boolean

        Public Function IsClipboardFormatAvailable(format As UInteger) As Boolean
            Return NativeIsClipboardFormatAvailable(format)
        End Function

        ''' <summary>IntPtr.Zero when the clipboard holds no data in this format.</summary>
        Public Function GetClipboardData(format As UInteger) As IntPtr
            Return NativeGetClipboardData(format)
        End Function

        Public Function EmptyClipboard() As Boolean
            Return NativeEmptyClipboard()
        End Function

        ''' <summary>The clipboard takes ownership of the handle.</summary>
        Public Function SetClipboardData(format As UInteger, handle As IntPtr) As IntPtr
            Return NativeSetClipboardData(format, handle)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If IsOpen Then
                CloseClipboard()
                _IsOpen = False
            End If
        End Sub

        <DllImport("user32.dll", SetLastError:=True)>
        Private Shared Function OpenClipboard(hWndNewOwner As IntPtr) As Boolean
        End Function

        <DllImport("user32.dll", SetLastError:=True)>
        Private Shared Function CloseClipboard() As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="IsClipboardFormatAvailable")>
        Private Shared Function NativeIsClipboardFormatAvailable(format As UInteger) As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="GetClipboardData", SetLastError:=True)>
        Private Shared Function NativeGetClipboardData(uFormat As UInteger) As IntPtr
        End Function

        <DllImport("user32.dll", EntryPoint:="EmptyClipboard", SetLastError:=True)>
        Private Shared Function NativeEmptyClipboard() As Boolean
        End Function

        <DllImport("user32.dll", EntryPoint:="SetClipboardData", SetLastError:=True)>
        Private Shared Function NativeSetClipboardData(uFormat As UInteger, hMem As IntPtr) As IntPtr
        End Function
    End Class
End Namespace
