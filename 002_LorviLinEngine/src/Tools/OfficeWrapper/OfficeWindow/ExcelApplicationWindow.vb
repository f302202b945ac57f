' Presents the whole Excel application frame as an IOfficeWindow. ExcelApplication uses it when
' windows are not handled separately or when there is no active window. Key and HWND both come
' from the application's Hwnd, and the position and size are read live from the application on
' every access.
Namespace Tools.OfficeWrapper.OfficeWindow
    Friend Class ExcelApplicationWindow
        Implements IOfficeWindow

        Private ReadOnly _appXls As Microsoft.Office.Interop.Excel.Application

        Public Sub New(appXls As Microsoft.Office.Interop.Excel.Application)
            _appXls = appXls
        End Sub

        Public ReadOnly Property Key As Object Implements IOfficeWindow.Key
            Get
                ' Returns the boxed Hwnd value itself, so two wrappers of the same application
                ' yield equal keys.
                Return _appXls.Hwnd
            End Get
        End Property

        Public ReadOnly Property HWND As IntPtr Implements IOfficeWindow.HWND
            Get
                ' Converts the integer handle to IntPtr for callers that need a native window
                ' handle.
                Return CType(_appXls.Hwnd, IntPtr)
            End Get
        End Property

        Public ReadOnly Property Left As Single Implements IOfficeWindow.Left
            Get
                Return _appXls.Left
            End Get
        End Property

        Public ReadOnly Property Top As Single Implements IOfficeWindow.Top
            Get
                Return _appXls.Top
            End Get
        End Property

        Public ReadOnly Property Width As Single Implements IOfficeWindow.Width
            Get
                Return _appXls.Width
            End Get
        End Property

        Public ReadOnly Property Height As Single Implements IOfficeWindow.Height
            Get
                Return _appXls.Height
            End Get
        End Property
    End Class
End Namespace
