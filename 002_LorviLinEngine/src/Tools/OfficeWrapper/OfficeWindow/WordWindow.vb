' Wraps one Word window as an IOfficeWindow. Its Key is delegated to WordApplication.WindowToKey,
' so it matches the keys that class produces. The native handle is read through the
' BackwardCompatibleHwnd extension inside GetHwnd, which carries the corrupted-state attribute.
' The geometry is read live from the COM window on each access.
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports System.Runtime.ExceptionServices

Namespace Tools.OfficeWrapper.OfficeWindow
    Public Class WordWindow
        Implements IOfficeWindow
        Private ReadOnly _window As Microsoft.Office.Interop.Word.Window
        Public ReadOnly Property Key As Object Implements IOfficeWindow.Key
            Get
                Return WordApplication.WindowToKey(_window)
            End Get
        End Property

        Public ReadOnly Property HWND As IntPtr Implements IOfficeWindow.HWND
            Get
                ' All handle reads go through GetHwnd, so the attribute applies to every HWND
                ' access.
                Return GetHwnd()
            End Get
        End Property

        ''' <summary>
        ''' Under .NET Framework, this attribute controls whether corrupted-state exceptions, such
        ''' as access violations raised during the COM call, can be handled within this method.
        ''' </summary>
        <HandleProcessCorruptedStateExceptions()>
        Private Function GetHwnd() As IntPtr
            Dim value As IntPtr = New IntPtr(_window.BackwardCompatibleHwnd())
            Return value
        End Function

        Public ReadOnly Property Left As Single Implements IOfficeWindow.Left
            Get
                Return _window.Left
            End Get
        End Property

        Public ReadOnly Property Top As Single Implements IOfficeWindow.Top
            Get
                Return _window.Top
            End Get
        End Property

        Public ReadOnly Property Width As Single Implements IOfficeWindow.Width
            Get
                Return _window.Width
            End Get
        End Property

        Public ReadOnly Property Height As Single Implements IOfficeWindow.Height
            Get
                Return _window.Height
            End Get
        End Property

        Public Sub New(window As Microsoft.Office.Interop.Word.Window)
            _window = window
        End Sub
    End Class
End Namespace
