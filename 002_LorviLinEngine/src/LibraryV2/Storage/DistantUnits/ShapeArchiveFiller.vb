' Writes each stored shape's data bytes to the archive under that shape's own data file name.
Imports System.IO.Compression

Namespace LibraryV2.Storage.DistantUnits
    Friend Class ShapeArchiveFiller
        Inherits ArchiveFillerBase

        Public Sub New(content As StoredContent.IStoredContent)
            MyBase.New(content)
        End Sub

        Protected Overrides Sub AddContentToArchive(archive As ZipArchive)
            ' With no shapes, the archive holds only Content.json and thumbnails.
            For Each shape As Shape.IStoredShape In Me.Content.Shapes
                AddDocumentToArchive(archive, shape.DataFileName, shape.ShapeData)
            Next
        End Sub
    End Class
End Namespace
