' Copies a list of files from a folder on disk into the archive, each under its own name, between
' the base class's Content.json and thumbnail entries.
Imports System.IO.Compression
Imports System.IO

Namespace LibraryV2.Storage.DistantUnits
    Friend Class DynamicTemplateArchiveFiller
        Inherits ArchiveFillerBase

        ReadOnly _sourceFolder As String
        ReadOnly _filesToAdd As IEnumerable(Of String)

        Public Sub New(content As StoredContent.IStoredContent, sourceFolder As String, filesToAdd As IEnumerable(Of String))
            MyBase.New(content)
            Me._sourceFolder = sourceFolder
            Me._filesToAdd = filesToAdd
        End Sub

        Protected Overrides Sub AddContentToArchive(archive As ZipArchive)
            For Each filename In Me._filesToAdd
                ' Each file is read fully into memory before being written; a missing file makes
                ' ReadAllBytes throw and stops the fill.
                Dim content As Byte() = GetFileContent(filename)
                AddDocumentToArchive(archive, filename, content)
            Next
        End Sub

        Private Function GetFileContent(filename As String) As Byte()
            ' The same name is both the path under the source folder and the entry name, e.g.
            ' a.pptx is read from the source folder and stored as a.pptx.
            Dim sourcePath = Path.Combine(Me._sourceFolder, filename)
            Return File.ReadAllBytes(sourcePath)
        End Function

    End Class
End Namespace
