Imports System.Runtime.InteropServices

Namespace ImportExcel.Helpers

    ''' <summary>
    ''' The running Word, or a new one started when none runs. The application stays open when
    ''' the wrapper is disposed; only this reference to it is released.
    ''' </summary>
    Friend Class WordApplicationLifetimeWrapper
        Implements IDisposable

        Public ReadOnly Property Application As Microsoft.Office.Interop.Word.Application

        Public Sub New()
            Try
                Application = CType(GetObject(, "Word.Application"), Microsoft.Office.Interop.Word.Application)
            Catch
                Application = New Microsoft.Office.Interop.Word.Application()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Marshal.IsComObject(Application) Then Marshal.ReleaseComObject(Application)
        End Sub
    End Class
End Namespace
