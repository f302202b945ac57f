' Presents the whole PowerPoint application frame as an IOfficeWindow. Key and HWND both come from
' the application's HWND, so a wrapper's key and handle refer to the same value. Left, Top, Width
' and Height are read live from the application on every access, so they follow the frame when it
' moves or is resized.
Namespace Tools.OfficeWrapper.OfficeWindow
    Friend Class PowerpointApplicationWindow
        Implements IOfficeWindow

        Private ReadOnly _appP As Microsoft.Office.Interop.PowerPoint.Application

        Public Sub New(appP As Microsoft.Office.Interop.PowerPoint.Application)
            _appP = appP
        End Sub

        Public ReadOnly Property Key As Object Implements IOfficeWindow.Key
            Get
                ' Returns the boxed HWND value, so two wrappers of the same application produce
                ' equal keys.
                Return _appP.HWND
            End Get
        End Property

        Public ReadOnly Property HWND As IntPtr Implements IOfficeWindow.HWND
            Get
                ' The same value converted to IntPtr.
                Return CType(_appP.HWND, IntPtr)
            End Get
        End Property

        Public ReadOnly Property Left As Single Implements IOfficeWindow.Left
            Get
                Return _appP.Left
            End Get
        End Property

        Public ReadOnly Property Top As Single Implements IOfficeWindow.Top
            Get
                Return _appP.Top
            End Get
        End Property

        Public ReadOnly Property Width As Single Implements IOfficeWindow.Width
            Get
                Return _appP.Width
            End Get
        End Property

        Public ReadOnly Property Height As Single Implements IOfficeWindow.Height
            Get
                Return _appP.Height
            End Get
        End Property
    End Class
End Namespace
