Imports System.IO
Imports LorviLin.Common.Logging

Namespace LibraryV2.Storage.LocalCache
''' <summary>
''' Reads and writes the two JSON dictionaries. Each write replaces the whole file.
''' </summary>
Friend Class LocalCacheMapSerializer
Implements ILocalCacheMapSerializer

    Private ReadOnly _cacheFilePath As String
    Private ReadOnly _syncStateFilePath As String

    Public Sub New(cacheFilePath As String, syncStateFilePath As String)
        _cacheFilePath = cacheFilePath
        _syncStateFilePath = syncStateFilePath
    End Sub


    Public Function DeserializeCache() As IDictionary(Of String, DistantFileInformation) Implements ILocalCacheMapSerializer.DeserializeCache
        Return Deserialize(Of DistantFileInformation)(_cacheFilePath)
    End Function

    Public Function DeserializeSyncState() As IDictionary(Of String, Date) Implements ILocalCacheMapSerializer.DeserializeSyncState
        Return Deserialize(Of Date)(_syncStateFilePath)
    End Function

    Public Sub SerializeCacheFile(storageUnitsMap As IDictionary(Of String, DistantFileInformation)) Implements ILocalCacheMapSerializer.SerializeCacheFile
        File.WriteAllText(_cacheFilePath, Newtonsoft.Json.JsonConvert.SerializeObject(storageUnitsMap))
    End Sub

    Public Sub SerializeSyncState(syncState As IDictionary(Of String, Date)) Implements ILocalCacheMapSerializer.SerializeSyncState
        File.WriteAllText(_syncStateFilePath, Newtonsoft.Json.JsonConvert.SerializeObject(syncState))
    End Sub

    Private Shared Function Deserialize(Of T)(path As String) As IDictionary(Of String, T)
        Try
            ' A missing file is the normal first-run case, so it returns empty without logging.
            If Not File.Exists(path) Then Return New Dictionary(Of String, T)
            Dim s = File.ReadAllText(path)
            If String.IsNullOrWhiteSpace(s) Then
                Log.[Error]($"{path} is empty")
                Return New Dictionary(Of String, T)
            End If
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, T))(s)
        Catch e As Exception
            Log.Fatal($"couldn't load {path}", e)
            Return New Dictionary(Of String, T)
        End Try
    End Function


End Class
End Namespace
