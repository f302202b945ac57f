Namespace LibraryV2.Storage.Synchronization

    ''' <summary>
    ''' Interface that describe the last date time of the local cache compared to the distant file system
    ''' </summary>
    Public Interface ILastSynchronization

        ''' <summary>
        ''' Both values are UTC dates, so compare them only with UTC times. The second is per
        ''' library root.
        ''' </summary>
        Function GetDateTimeUtc() As Date
        Function GetLastSyncTimeUtc(libraryRootPath As String) As Date

    End Interface

End Namespace
