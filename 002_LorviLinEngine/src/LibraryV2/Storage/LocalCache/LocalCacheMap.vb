' Keeps an in-memory map from cache ids (GUID strings) to distant file information, plus a last
' sync date for each library root. Both are read from the cache and sync-state files in the given
' folder when the object is constructed, and are written back only when Save runs. Read and hidden
' notifications are loaded from all apps through two cross-application persistence proxies, but
' each list is saved only under the current app type. Add, Delete and UpdateLastSyncDate change
' memory only, so callers must call Save to persist them. RefreshReadAndHiddenNotifications
' replaces both lists with new objects, so lists obtained earlier through the properties stop
' reflecting the stored state.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.LibraryV2.Notifications

Namespace LibraryV2.Storage.LocalCache
Friend Class LocalCacheMap
    Implements ILocalCacheMap

    Private Const CacheFileName As String = "Cache.json"
    Private Const SyncStateFileName As String = "SyncState.json"
    Private Const ReadNotificationsFileName As String = "Notifications.json"
    Private Const HiddenNotificationsFileName As String = "HiddenNotifications.json"

    Private ReadOnly _cacheFolder As DirectoryInfo
    Private ReadOnly _storageUnitsMapSerializer As ILocalCacheMapSerializer

    Private ReadOnly _cachedNameToDistantInfo As IDictionary(Of String, DistantFileInformation)
    Private ReadOnly _syncState As IDictionary(Of String, Date)
    Private ReadOnly _crossAppReadNotificationPersistenceProxy As CrossApplicationNotificationPersistenceProxy
    Private ReadOnly _crossAppHiddenNotificationPersistenceProxy As CrossApplicationNotificationPersistenceProxy

    ''' <summary>
    ''' Reassigned on every refresh; callers edit the list returned by the property, then call the
    ''' matching Save method to persist it.
    ''' </summary>
    Private _readNotifications, _hiddenNotifications As IList(Of INotification)

    Public ReadOnly Property ReadNotifications As IList(Of INotification) Implements ILocalCacheMap.ReadNotifications
        Get
            Return _readNotifications
        End Get
    End Property

    Public ReadOnly Property HiddenNotifications As IList(Of INotification) Implements ILocalCacheMap.HiddenNotifications
        Get
            Return _hiddenNotifications
        End Get
    End Property

    Private ReadOnly Property CacheFilePath As String
        Get
            Return Path.Combine(_cacheFolder.FullName, CacheFileName)
        End Get
    End Property

    Private ReadOnly Property SyncStateFilePath As String
        Get
            Return Path.Combine(_cacheFolder.FullName, SyncStateFileName)
        End Get
    End Property

    Public Sub New(cacheFolder As DirectoryInfo)
        _cacheFolder = cacheFolder
        ' CacheFilePath and SyncStateFilePath both read _cacheFolder, so it must be assigned
        ' before this line.
        _storageUnitsMapSerializer = New LocalCacheMapSerializer(CacheFilePath, SyncStateFilePath)
        _cachedNameToDistantInfo = _storageUnitsMapSerializer.DeserializeCache()
        _syncState = _storageUnitsMapSerializer.DeserializeSyncState()

        Dim contentManager = New LocalContentManager()
        Dim jsonFileService = New JsonFileSerializationService()
        Dim notificationsPersistenceFactory = New NotificationPersistenceFactory(jsonFileService)
        ' The two proxies share one content manager and one factory and differ only in the file
        ' name they persist to.
        _crossAppReadNotificationPersistenceProxy = New CrossApplicationNotificationPersistenceProxy(ReadNotificationsFileName, contentManager, notificationsPersistenceFactory)
        _crossAppHiddenNotificationPersistenceProxy = New CrossApplicationNotificationPersistenceProxy(HiddenNotificationsFileName, contentManager, notificationsPersistenceFactory)

        ' Loads the lists here so the notification properties do not return Nothing right after
        ' construction.
        RefreshReadAndHiddenNotifications()
    End Sub

    Public Sub Add(distantFileInformation As DistantFileInformation, id As Guid) Implements ILocalCacheMap.Add
        ' Indexer assignment overwrites an existing entry for the same id instead of throwing, so
        ' re-adding an id updates it.
        _cachedNameToDistantInfo(id.ToString()) = distantFileInformation
    End Sub

    Public Sub Delete(distantPath As StructuredPath) Implements ILocalCacheMap.Delete
        ' Single throws when no entry or more than one entry has this path, so each distant path
        ' must map to exactly one id.
        Dim name = (From item As KeyValuePair(Of String, DistantFileInformation) In _cachedNameToDistantInfo
                    Where item.Value.StructuredPath.Equals(distantPath)).Single().Key
        _cachedNameToDistantInfo.Remove(name)
    End Sub

    Public Sub Delete(guid As Guid) Implements ILocalCacheMap.Delete
        ' Remove returns False for an unknown key, so deleting an id that is not cached does
        ' nothing.
        _cachedNameToDistantInfo.Remove(guid.ToString())
    End Sub

    Public Function GetDistantInformation(cachedId As Guid) As DistantFileInformation Implements ILocalCacheMap.GetDistantInformation
        ' The indexer throws KeyNotFoundException for an id that was never added.
        Return _cachedNameToDistantInfo(cachedId.ToString())
    End Function

    Public Sub CleanLastSyncDateForOtherRoots(currentLibraryRootPaths As IEnumerable(Of String)) Implements ILocalCacheMap.CleanLastSyncDateForOtherRoots
        ' ToList copies the keys so entries can be removed while iterating; for keys {A, B, C} and
        ' current roots {A}, B and C are removed.
        _syncState.Keys.ToList().Except(currentLibraryRootPaths).ForEach(Sub(rootPath) _syncState.Remove(rootPath))
    End Sub


    Public Function GetLastWriteTimeUtc() As Date Implements ILocalCacheMap.GetLastWriteTimeUtc
        Dim cacheFileInfo = New FileInfo(CacheFilePath)
        ' Date.MinValue stands for a cache that was never written, so it compares as older than
        ' any real timestamp.
        Return If(cacheFileInfo.Exists, cacheFileInfo.LastWriteTimeUtc, Date.MinValue)
    End Function

    Public Function GetLastSyncDateUtc(libraryRootName As String) As Date Implements ILocalCacheMap.GetLastSyncDateUtc
        ' An unknown root also yields Date.MinValue, which callers can treat as never synced.
        Return If(_syncState.ContainsKey(libraryRootName), _syncState(libraryRootName), Date.MinValue)
    End Function


    Public Sub UpdateLastSyncDate(libraryRootPath As String, syncTimeUtc As Date) Implements ILocalCacheMap.UpdateLastSyncDate
        _syncState(libraryRootPath) = syncTimeUtc
    End Sub


    Public Function GetId(distantPath As StructuredPath) As Guid Implements ILocalCacheMap.GetId

        Dim id = (From kvp As KeyValuePair(Of String, DistantFileInformation) In _cachedNameToDistantInfo
                  Where kvp.Value.StructuredPath.Equals(distantPath)).Single().Key
        ' Keys are stored by Add as Guid.ToString(), so Guid.Parse recovers the original id; the
        ' lookup has the same single-match rule as Delete.
        Return Guid.Parse(id)
    End Function

    Public Function GetIds() As IEnumerable(Of Guid) Implements ILocalCacheMap.GetIds
        ' Evaluated lazily, so changing the dictionary while this sequence is being enumerated
        ' throws.
        Return _cachedNameToDistantInfo.Keys.Select(Function(id) Guid.Parse(id))
    End Function

    Public Sub Save() Implements ILocalCacheMap.Save
        _storageUnitsMapSerializer.SerializeCacheFile(_cachedNameToDistantInfo)
        _storageUnitsMapSerializer.SerializeSyncState(_syncState)
    End Sub

    Public Sub RefreshReadAndHiddenNotifications() Implements ILocalCacheMap.RefreshReadAndHiddenNotifications
        _readNotifications = _crossAppReadNotificationPersistenceProxy.LoadFromAllApps().Select(AddressOf NotificationFactory.CreateFromDto).ToList()
        _hiddenNotifications = _crossAppHiddenNotificationPersistenceProxy.LoadFromAllApps().Select(AddressOf NotificationFactory.CreateFromDto).ToList()
    End Sub

    Public Sub SaveReadNotifications() Implements ILocalCacheMap.SaveReadNotifications
        Dim readNotificationDtoList = ToDtoList(ReadNotifications)
        ' Only the current app's share is written, while a refresh merges the lists of all apps.
        _crossAppReadNotificationPersistenceProxy.SaveForApp(OfficeAppTypeFinder.CurrentAppType, readNotificationDtoList)
    End Sub

    Public Sub SaveHiddenNotifications() Implements ILocalCacheMap.SaveHiddenNotifications
        Dim hiddenNotificationDtoList = ToDtoList(HiddenNotifications)
        _crossAppHiddenNotificationPersistenceProxy.SaveForApp(OfficeAppTypeFinder.CurrentAppType, hiddenNotificationDtoList)
    End Sub
    
    Private Shared Function ToDtoList(notifications As IList(Of INotification)) As List(Of NotificationDTO)
        ' ToList materializes the DTOs now, so the proxy receives a fixed list.
        Return notifications.Select(Function(n) n.ToDto()).ToList()
    End Function

End Class

End Namespace
