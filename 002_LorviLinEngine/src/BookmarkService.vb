' Turns a base64 string holding a gzip-compressed JSON Bookmark into an MD5 hash of its
' ExplorationState. The string is decoded, unzipped and deserialized, then only the exploration
' state is serialized again and hashed.
Imports System.Convert
Imports LorviLin.Engine.PowerBi.Model
Imports Newtonsoft.Json

Public Class BookmarkService

    Private Shared Function DecodeBookmark(base64Bookmark As String) As Bookmark

        Dim gzipedArray As Byte() = FromBase64String(base64Bookmark)

        Dim ungzipedString = Common.Helpers.GZip.Unzip(gzipedArray)

        Dim bookmark = JsonConvert.DeserializeObject(Of Bookmark)(ungzipedString)

        Return bookmark
    End Function

    Private Shared Function GetBookmarkHash(bookmark As Bookmark) As String
        Dim explorationState As String = JsonConvert.SerializeObject(bookmark.ExplorationState)

        Dim bookmarkHash = Common.Helpers.Hasher.GetMd5(explorationState)

        Return bookmarkHash
    End Function
    Public Shared Function GetHashFromEncodedString(base64Bookmark As String) As String

        ' Any exception from decoding, unzipping, parsing or hashing is swallowed, so malformed
        ' input yields an empty string.
        Try
            Dim bookmark = DecodeBookmark(base64Bookmark)

            Dim hash = GetBookmarkHash(bookmark)

            Return hash
        Catch
            Return ""
        End Try
    End Function


End Class
