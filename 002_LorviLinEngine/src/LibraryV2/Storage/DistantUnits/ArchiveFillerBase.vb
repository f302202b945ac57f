' Writes a storage unit into a zip archive. FillZipArchive stores the serialized content metadata
' as Content.json, lets the subclass add its own entries, then adds each item's thumbnail.
' Subclasses supply only AddContentToArchive and reuse AddDocumentToArchive to store byte arrays
' as entries.
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.DistantUnits
    Friend MustInherit Class ArchiveFillerBase
        Implements IArchiveFiller

        Protected ReadOnly Content As IStoredContent

        Protected MustOverride Sub AddContentToArchive(archive As ZipArchive)

        Public Sub New(content As StoredContent.IStoredContent)
            Me.Content = content
        End Sub

        Public Sub FillZipArchive(archive As ZipArchive) Implements IArchiveFiller.FillZipArchive
            ' The call order sets the entry order in the archive: metadata first, subclass content
            ' second, thumbnails last.
            SaveJsonContent(archive)
            AddContentToArchive(archive)
            SaveThumbnails(archive)
        End Sub

        Private Sub SaveJsonContent(archive As ZipArchive)
            Dim serialized As String = JsonConvert.SerializeObject(Me.Content)
            Dim entry As ZipArchiveEntry = archive.CreateEntryOrThrow("Content.json")
            ' Disposing the writer flushes the text and closes the entry stream, since a zip
            ' archive being created allows only one open entry at a time.
            Using contentWriter As StreamWriter = New StreamWriter(entry.Open())
                contentWriter.Write(serialized)
            End Using
        End Sub

        Private Sub SaveThumbnails(archive As ZipArchive)
            ' Items without a thumbnail are skipped; ToList materializes the filtered items before
            ' any entry is written.
            Me.Content.Items.
                Where(Function(item) item.HasThumbnail).
                ToList().
                ForEach(Sub(item) AddDocumentToArchive(archive, item.ThumbnailFileName, item.Thumbnail))
        End Sub

        Protected Shared Sub AddDocumentToArchive(archive As ZipArchive, fileName As String, document As Byte())
            Dim entry As ZipArchiveEntry = archive.CreateEntryOrThrow(fileName)
            Using writer As Stream = entry.Open()
                writer.Write(document, 0, document.Length)
            End Using
        End Sub


    End Class
End Namespace
