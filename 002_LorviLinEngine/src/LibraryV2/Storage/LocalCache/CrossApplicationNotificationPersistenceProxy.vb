Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.Config.LocalSettings

Namespace LibraryV2.Storage.LocalCache

''' <summary>
''' Keeps one notification file per office application type, each under that application's own
''' library cache directory.
''' </summary>
Friend Class CrossApplicationNotificationPersistenceProxy
    Private ReadOnly _notificationsPersistences As Dictionary _
    (Of OfficeAppType, INotificationsPersistence)
    Private ReadOnly _notificationFileRelativePath As String
    Private ReadOnly _localContentManager As ILocalContentManager
    Private ReadOnly _notificationPersistenceFactory As INotificationPersistenceFactory

    Public Sub New(notificationFileRelativePath As String, localContentManager As ILocalContentManager, notificationPersistenceFactory As INotificationPersistenceFactory)
        _notificationFileRelativePath = notificationFileRelativePath
        _localContentManager = localContentManager
        _notificationPersistenceFactory = notificationPersistenceFactory
        ' Each host with a library cache (Excel, Word, PowerPoint) gets a persistence. File paths are resolved once here, so later cache directory
        ' changes are not picked up.
        _notificationsPersistences = _
            (New List(Of OfficeAppType) From
                {
                    OfficeAppType.Excel,
                    OfficeAppType.Word,
                    OfficeAppType.PowerPoint
                }).ToDictionary(
                Function(type) type,
                Function(type) CreateNotificationPersistenceFor(type))
    End Sub

    Private Function CreateNotificationPersistenceFor(officeAppType As OfficeAppType) As INotificationsPersistence
        Dim notificationFile As String =
            GetNotificationsFilePathFor(officeAppType)
        Return _notificationPersistenceFactory.CreateFrom(notificationFile)
    End Function

    ''' <summary>
    ''' The same notification may be stored by several applications. Entries with equal Id and
    ''' NotificationDate collapse to the first one seen.
    ''' </summary>
    Public Function LoadFromAllApps() As IList(Of LibraryV2.Notifications.NotificationDTO)
        Return _notificationsPersistences.Values _
            .SelectMany(Function(n) n.Load) _
            .DistinctBy(Function(n) (n.Id, n.NotificationDate)) _
            .ToList
    End Function

    ''' <summary>
    ''' app must have a value; Nothing throws InvalidOperationException at .Value.
    ''' </summary>
    Public Sub SaveForApp(app As OfficeAppType?, notifications As IList(Of LibraryV2.Notifications.NotificationDTO))
        _notificationsPersistences(app.Value).Save(notifications)
    End Sub

    Private Function GetNotificationsFilePathFor(officeAppType As OfficeAppType?) As String
        Dim libraryCacheDirectory As String = _
            _localContentManager.GetLibraryCacheDirectory(officeAppType).FullName
        Return IO.Path.Combine(
            libraryCacheDirectory,
            _notificationFileRelativePath)
    End Function
End Class
End Namespace
