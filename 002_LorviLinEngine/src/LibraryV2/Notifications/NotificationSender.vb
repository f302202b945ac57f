' Records a library notification by appending it to a JSON list stored under a library root and
' publishing that list again, and shows an informational dialog that the user can turn off.
' SendNotificationAsync runs the steps in order: check for a publish conflict and force a
' synchronization if there is one, read the cached list through the injected local cache and
' reader, add the new entry and cap the list at fifty, wrap it as one stored JSON file, publish
' it, then track the statistic. The dialog method is shared and independent of the instance state.
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.Tools
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Notifications
Public Class NotificationSender
    Private Const NotificationIconName As String = "SingleNotificationIcon"

    Public Const MaxNotificationsToStore As Integer = 50

    Private ReadOnly _localCache As ILocalCache
    Private ReadOnly _cachedNotificationsReader As ICachedNotificationsReader

    Public Sub New(localCache As ILocalCache, cachedNotificationsReader As CachedNotificationsReader)
        _localCache = localCache
        _cachedNotificationsReader = cachedNotificationsReader
    End Sub

    Private Function GetCachedNotifications(storedFileName As String, notificationsDirectoryPath As Common.Helpers.StructuredPath) As List(Of INotification)
        ' The stored name gets the ".jsonlib" extension under the root, so "abc" is read from
        ' "abc.jsonlib".
        Dim fileName = storedFileName & ".jsonlib"
        Dim cachedStorageUnit = _localCache.GetCachedStorageUnit(notificationsDirectoryPath.Combine(fileName).PathAsString)
        Return _cachedNotificationsReader.GetCachedNotifications(cachedStorageUnit)
    End Function

    Private Shared Function UpdateNotifications(notifications As List(Of INotification), newNotification As INotification) As List(Of INotification)
        ' The list is mutated in place first, and the trim may replace it with a new list, so
        ' callers must use the return value.
        notifications.Add(newNotification)
        If notifications.Count > MaxNotificationsToStore Then
            ' With 51 entries, they are sorted newest first by TimeStamp and the oldest one is
            ' dropped. Below the cap, insertion order is kept.
            notifications = notifications.OrderByDescending(Function(n) n.TimeStamp).Take(MaxNotificationsToStore).ToList()
        End If

        Return notifications
    End Function

    Private Shared Function GetStoredItems(archiveFileName As String, notifications As List(Of INotification)) As List(Of IStoredItem)
        Dim item = GetStoredItem(archiveFileName, notifications)
        Dim items = New List(Of IStoredItem)
        items.Add(item)
        Return items
    End Function

    Private Shared Function GetStoredItem(archiveFileName As String, notifications As List(Of INotification)) As Storage.JsonFile.StoredJsonFile
        Dim userName = Environment.UserName
        ' The author is the current Windows user, and the time is recorded in UTC when the item is
        ' built.
        Dim timestamp = DateTime.Now.ToUniversalTime()

        ' Each notification is converted to its DTO form before it is stored.
        Return New Storage.JsonFile.StoredJsonFile("notif", archiveFileName, "Library notifications", userName, timestamp, notifications.Select(Function(notification) notification.ToDto()).ToList())
    End Function

    Public Shared Sub ShowNotificationInformation()
        ' The method returns before any window is created when the user has hidden the message.
        If Config.LocalSettings.UserSettings.Instance.HideLibraryNotificationMsg Then
            Return
        End If

        Dim viewModel = New Tools.LorviLinTheme.Windows.Information.InformationViewModel(Common.Language.Messages.LibraryV2.UI.NotificationConfirm, NotificationIconName, Common.Language.Messages.Common2.Ok, True, False, Nothing)
        Dim view = New Tools.LorviLinTheme.Windows.Information.InformationWindow(viewModel)

        view.SaferShowDialogWithOwner(Common.Language.Messages.LibraryV2.UI.NotificationConfirm)

        ' The setting is only ever set to True here. Nothing in this class turns it back off.
        If viewModel.DoNotDisplayAgain Then
            Config.LocalSettings.UserSettings.Instance.HideLibraryNotificationMsg = True
        End If
    End Sub

    Public Async Function SendNotificationAsync(newNotification As IStorableNotification, libraryRoot As ILibraryRoot) As Threading.Tasks.Task
        Dim storedFileName = newNotification.StoredFileName

        Dim publisher = New JsonFilePublisher(storedFileName, libraryRoot.Path)
        ' Synchronizing first makes the cached list read below reflect the synchronized state
        ' before the new entry is added.
        If publisher.IsConflict() Then
            Await ForceSynchronizationAsync(libraryRoot)
        End If

        Dim notifications = GetCachedNotifications(storedFileName, libraryRoot.Path)
        notifications = UpdateNotifications(notifications, newNotification)
        Dim items = GetStoredItems(storedFileName, notifications)

        Await publisher.PublishAsync(items)
        ' The statistic is tracked only after publishing completes, so it is skipped if
        ' PublishAsync throws.
        StatsTracker.TrackSingleAction(newNotification.Statistic)
    End Function

    Private Shared Async Function ForceSynchronizationAsync(libraryRoot As ILibraryRoot) As Threading.Tasks.Task
        ' The sync system is resolved from the Ninject kernel, and the method waits until
        ' synchronization of just this one root completes.
        Dim syncSystem = NinjectHelpers.NinjectKernel.Get(Of ISyncSystem)
        Await syncSystem.PerformSynchronizationUntilCompletionAsync(New ILibraryRoot() {libraryRoot})
    End Function
End Class
End Namespace
