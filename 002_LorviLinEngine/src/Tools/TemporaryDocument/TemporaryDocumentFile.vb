Imports System.IO

Namespace Tools.TemporaryDocument

    ''' <summary>
    ''' A file of its own in the user's temporary folder, deleted when disposed. The temporary
    ''' documents below open such a file, so that the original is never changed.
    ''' </summary>
    Public MustInherit Class TemporaryDocumentFile
        Implements IDisposable

        Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "LorviLin", "TemporaryDocuments")

        Public ReadOnly Property File As FileInfo

        Protected Sub New(extension As String)
            Directory.CreateDirectory(Folder)
            File = New FileInfo(Path.Combine(Folder, Guid.NewGuid().ToString("N") & extension))
        End Sub

        Protected Sub New(source As FileInfo)
            Me.New(source.Extension)
            source.CopyTo(File.FullName)
        End Sub

        ''' <summary>Closes what is open on the file, without saving.</summary>
        Protected MustOverride Sub CloseDocument()

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                CloseDocument()
            Finally
                File.Refresh()
                If File.Exists Then File.Delete()
            End Try
        End Sub

    End Class

End Namespace
