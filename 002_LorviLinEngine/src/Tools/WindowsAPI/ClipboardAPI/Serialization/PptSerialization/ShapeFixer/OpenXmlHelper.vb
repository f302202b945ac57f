Imports System.IO
Imports System.IO.Compression
Imports LorviLin.Common.Extensions

Namespace Tools.WindowsAPI.ClipboardAPI.Serialization.PptSerialization.ShapeFixer
    ''' <summary>
    ''' Reads and writes the parts of a package opened as a zip archive. Part names may start with
    ''' "/", as in the content-types part; the zip entries are named without it.
    ''' </summary>
    Public NotInheritable Class OpenXmlHelper

        Private Sub New()
        End Sub

        ''' <summary>Adds the whole content of the stream as a new part; a part of that name already there stops it.</summary>
        Public Shared Sub AddFileToArchive(archive As ZipArchive, fileName As String, file As MemoryStream)
            Using destination As Stream = archive.CreateEntryOrThrow(ToEntryName(fileName)).Open()
                file.WriteTo(destination)
            End Using
        End Sub

        ''' <summary>A copy of the part's content, read from its start.</summary>
        Public Shared Function GetFileContent(archive As ZipArchive, fileName As String) As MemoryStream
            Dim entry As ZipArchiveEntry = archive.GetEntry(ToEntryName(fileName))
            If entry Is Nothing Then
                Throw New FileNotFoundException("The package holds no such part.", fileName)
            End If

            Dim content As New MemoryStream()
            Using source As Stream = entry.Open()
                source.CopyTo(content)
            End Using
            content.Position = 0
            Return content
        End Function

        Private Shared Function ToEntryName(fileName As String) As String
            Return fileName.TrimStart("/"c)
        End Function
    End Class
End Namespace
