' Persistence for the cache map: distant file information and sync dates, both keyed by string and
' read or written as whole dictionaries.
Namespace LibraryV2.Storage.LocalCache

    Public Interface ILocalCacheMapSerializer

        Function DeserializeCache() As IDictionary(Of String, DistantFileInformation)

        Function DeserializeSyncState() As IDictionary(Of String, Date)

        Sub SerializeCacheFile(storageUnitsMap As IDictionary(Of String, DistantFileInformation))

        Sub SerializeSyncState(syncState As IDictionary(Of String, Date))

    End Interface

End Namespace
