' Presents the whole Word application as an IOfficeWindow. The Key is the Application COM object
' itself, so keys compare by object reference rather than by a handle value. HWND is always
' IntPtr.Zero, so no native handle is available from this wrapper. Left, Top, Width and Height are
' read live from the application.
Namespace Tools.OfficeWrapper.OfficeWindow
    Friend Class WordApplicationWindow
        Implements IOfficeWindow

        Private ReadOnly _appW As Microsoft.Office.Interop.Word.Application

        Public Sub New(appW As Microsoft.Office.Interop.Word.Application)
            _appW = appW
        End Sub

        Public ReadOnly Property Key As Object Implements IOfficeWindow.Key
            Get
                ' The key is the wrapped object reference, not a number.
                Return _appW
            End Get
        End Property

        Public ReadOnly Property HWND As IntPtr Implements IOfficeWindow.HWND
            Get
                Return IntPtr.Zero
            End Get
        End Property

        Public ReadOnly Property Left As Single Implements IOfficeWindow.Left
            Get
                Return _appW.Left
            End Get
        End Property

        Public ReadOnly Property Top As Single Implements IOfficeWindow.Top
            Get
                Return _appW.Top
            End Get
        End Property

        Public ReadOnly Property Width As Single Implements IOfficeWindow.Width
            Get
                Return _appW.Width
            End Get
        End Property

        Public ReadOnly Property Height As Single Implements IOfficeWindow.Height
            Get
                Return _appW.Height
            End Get
        End Property
    End Class
End Namespace
