Imports System.Runtime.InteropServices

Namespace ImportExcel.Helpers

    ''' <summary>
    ''' The running PowerPoint, or a new one started when none runs. The application stays open when
    ''' the wrapper is disposed; only this reference to it is released.
    ''' </summary>
    Friend Class PowerPointApplicationLifetimeWrapper
        Implements IDisposable

        Public ReadOnly Property Application As Microsoft.Office.Interop.PowerPoint.Application

        Public Sub New()
            Try
                Application = CType(GetObject(, "PowerPoint.Application"), Microsoft.Office.Interop.PowerPoint.Application)
            Catch
                Application = New Microsoft.Office.Interop.PowerPoint.Application()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Marshal.IsComObject(Application) Then Marshal.ReleaseComObject(Application)
        End Sub
    End Class
End Namespace
