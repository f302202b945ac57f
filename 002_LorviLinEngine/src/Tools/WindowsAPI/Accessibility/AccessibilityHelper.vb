Imports System.Windows

Namespace Tools.WindowsAPI.Accessibility
    ''' <summary>
    ''' The document areas of the host windows, in WPF units relative to the window that holds them,
    ''' for the overlays drawn over them.
    ''' </summary>
    Public NotInheritable Class AccessibilityHelper
        Private Sub New()
        End Sub

        ''' <summary>The Excel desk (the sheets' area) inside the Excel window.</summary>
        Public Shared Function GetExcelDeskRect(workbook As MsExcel.Workbook) As Rect
            Dim mainWindow As New ManagedWindow(New IntPtr(workbook.Application.Hwnd))
            Dim desk = ManagedWindow.GetWindows(mainWindow.Handle, WindowClassNames.Excel, String.Empty).FirstOrDefault()
            Return RelativeTo(WindowPosition.GetRectangle(mainWindow), WindowPosition.GetRectangle(If(desk, mainWindow)))
        End Function

        ''' <summary>The whole document window of Word.</summary>
        Public Shared Function GetWindowRect(document As MsWord.Document) As Rect
            Dim bounds = WindowPosition.GetRectangle(New ManagedWindow(Extensions.Word.WordDocumentExtension.Hwnd(document)))
            Return New Rect(0, 0, bounds.Width, bounds.Height)
        End Function

        Private Shared Function RelativeTo(outer As RectangleF, inner As RectangleF) As Rect
            Return New Rect(inner.Left - outer.Left, inner.Top - outer.Top, inner.Width, inner.Height)
        End Function
    End Class
End Namespace
