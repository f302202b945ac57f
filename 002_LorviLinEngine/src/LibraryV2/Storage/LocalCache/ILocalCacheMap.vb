' Maps cached Guid ids to distant file information. Entries can be removed by structured path or
' by Guid, and lookups work in both directions. The map also holds last sync dates per root and
' the read and hidden notification lists it saves and refreshes.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Notifications

Namespace LibraryV2.Storage.LocalCache

    Public Interface ILocalCacheMap
        Sub Add(distantInformation As DistantFileInformation,
                id As Guid)

        Sub Delete(distantPath As StructuredPath)
        Sub Delete(guid As Guid)

        Sub Save()

        Sub SaveReadNotifications()
        Sub SaveHiddenNotifications()
        ReadOnly Property ReadNotifications As IList(Of INotification)
        ReadOnly Property HiddenNotifications As IList(Of INotification)
        Sub RefreshReadAndHiddenNotifications()

        Function GetDistantInformation(cachedId As Guid) As DistantFileInformation
        Function GetId(distantPath As StructuredPath) As Guid

        Function GetIds() As IEnumerable(Of Guid)
        Function GetLastWriteTimeUtc() As Date
        Function GetLastSyncDateUtc(libraryRootPath As String) As Date
        Sub UpdateLastSyncDate(libraryRootPath As String, syncTimeUtc As Date)

        ''' <summary>
        ''' Takes the roots still in use, so sync dates kept for other root paths can be dropped.
        ''' </summary>
        Sub CleanLastSyncDateForOtherRoots(currentLibraryRootPaths As IEnumerable(Of String))
    End Interface

End Namespace
