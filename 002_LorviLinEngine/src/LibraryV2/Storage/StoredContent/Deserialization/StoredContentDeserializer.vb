' Rebuilds stored content from a folder by reading Content.json into a StoredContent, using a
' serializer whose resolver maps the storage interfaces to concrete classes. It then gives every
' item the absolute path of its thumbnail inside that folder. Deserialize must keep this order,
' because that path is not stored in the JSON and the items' lazy thumbnail loading reads it.
Imports Newtonsoft.Json
Imports System.IO

Namespace LibraryV2.Storage.StoredContent.Deserialization
    Public Class StoredContentDeserializer
        Implements IStoredContentDeserializer

        Public Const MetadataFileName As String = "Content.json"

        Private Shared ReadOnly JsonSerializer As JsonSerializer = New JsonSerializer() With {.ContractResolver = New StoredContentContractResolver()}

        Friend Function Deserialize(ByVal folder As DirectoryInfo) As IStoredContent Implements IStoredContentDeserializer.Deserialize
            Dim obj = DeserializeContent(folder)
            SetThumbnails(obj.Items, folder)
            Return obj
        End Function

        Private Shared Function DeserializeContent(ByVal folder As DirectoryInfo) As IStoredContent
            ' Single throws when the folder holds no Content.json.
            Dim file As FileInfo = folder.GetFiles(MetadataFileName).Single()
            Using fs As FileStream = file.Open(FileMode.Open)
                Using sr As StreamReader = New StreamReader(fs)
                    Using jsonReader As JsonReader = New JsonTextReader(sr)
                        Dim obj = JsonSerializer.Deserialize(Of StoredContent)(jsonReader)
                        Return obj
                    End Using
                End Using
            End Using
        End Function

        Private Shared Sub SetThumbnails(ByVal items As IEnumerable(Of IStoredItem), ByVal folder As DirectoryInfo)
            For Each item In items
                ' For example, an item whose ThumbnailFileNameWithoutExtension is "abc" gets the
                ' folder's full path joined with "abc.png".
                item.ThumbnailFullName = Path.Combine(folder.FullName, item.ThumbnailFileName)
            Next
        End Sub
    End Class
End Namespace
