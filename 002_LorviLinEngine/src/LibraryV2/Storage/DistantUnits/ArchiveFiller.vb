' Adds one in-memory document under a caller-chosen entry name, between the base class's
' Content.json and thumbnail entries.
Namespace LibraryV2.Storage.DistantUnits
    Friend Class ArchiveFiller
        Inherits ArchiveFillerBase

        Private ReadOnly _document As Byte()
        Private ReadOnly _contentFileName As String

        Public Sub New(content As StoredContent.IStoredContent, document As Byte(), contentFileName As String)
            MyBase.New(content)
            Me._document = document
            Me._contentFileName = contentFileName
        End Sub

        Protected Overrides Sub AddContentToArchive(archive As System.IO.Compression.ZipArchive)
            ' The whole array is written; an empty array yields an empty entry.
            AddDocumentToArchive(archive, Me._contentFileName, Me._document)
        End Sub
    End Class
End Namespace
