Imports System.Runtime.InteropServices

Namespace ImportExcel.Helpers

    ''' <summary>
    ''' The running Office application of the given ProgID, or a new one started when none runs. The
    ''' application stays open when the wrapper is disposed; only this reference to it is released.
    ''' </summary>
    Friend Class OfficeApplicationLifetimeWrapper(Of TApplication As New)
        Implements IDisposable

        Public ReadOnly Property Application As TApplication

        Protected Sub New(progId As String)
            Try
                Application = CType(GetObject(, progId), TApplication)
            Catch
                Application = New TApplication()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Marshal.IsComObject(Application) Then Marshal.ReleaseComObject(Application)
        End Sub
    End Class

    ''' <summary>The running PowerPoint, or a new one.</summary>
    Friend Class PowerPointApplicationLifetimeWrapper
        Inherits OfficeApplicationLifetimeWrapper(Of Microsoft.Office.Interop.PowerPoint.Application)

        Public Sub New()
            MyBase.New("PowerPoint.Application")
        End Sub
    End Class

    ''' <summary>The running Word, or a new one.</summary>
    Friend Class WordApplicationLifetimeWrapper
        Inherits OfficeApplicationLifetimeWrapper(Of Microsoft.Office.Interop.Word.Application)

        Public Sub New()
            MyBase.New("Word.Application")
        End Sub
    End Class
End Namespace
