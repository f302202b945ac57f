' Adds one entry holding a caller-supplied object serialized with Json.NET, next to the base
' class's Content.json and thumbnails.
Imports System.IO
Imports System.IO.Compression
Imports LorviLin.Engine.LibraryV2.Storage.JsonFile
Imports Newtonsoft.Json
Imports LorviLin.Common.Extensions

Namespace LibraryV2.Storage.DistantUnits
    Friend Class JsonFileArchiveFiller
        Inherits ArchiveFillerBase
        Public Sub New(content As StoredContent.IStoredContent, contentToSerialize As Object)
            MyBase.New(content)
            Me.ContentToSerialize = contentToSerialize
        End Sub

        Private ReadOnly Property ContentToSerialize As Object

        Protected Overrides Sub AddContentToArchive(archive As ZipArchive)
            Dim serialized As String = JsonConvert.SerializeObject(ContentToSerialize)
            ' The entry is named after the first JsonFiles element with .json appended, e.g.
            ' settings gives settings.json; an empty JsonFiles makes First throw.
            Dim fileName = Me.Content.JsonFiles.First().Name
            Dim entry As ZipArchiveEntry = archive.CreateEntryOrThrow($"{fileName}.json")

            ' Disposing the writer flushes the serialized text into the entry before the next one
            ' is created.
            Using contentWriter As StreamWriter = New StreamWriter(entry.Open())
                contentWriter.Write(serialized)
            End Using
        End Sub

    End Class
End Namespace
