' Reads and writes one list of notifications in a single file through a file serialization
' service.
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Serialization

Namespace LibraryV2.Storage.LocalCache
Friend Class NotificationsPersistence
    Implements INotificationsPersistence

    Private ReadOnly _serializationService As IFileSerializationService
    Private ReadOnly _notificationFile As IFile

    Public Sub New(serializationService As IFileSerializationService, notificationFile As IFile)
        _serializationService = serializationService
        _notificationFile = notificationFile
    End Sub

    ''' <summary>
    ''' Returns an empty list in each failure case: a missing file, a file that deserializes to
    ''' Nothing or to an empty list, and any exception. Each case is logged, so callers can
    ''' enumerate the result without null checks.
    ''' </summary>
    Public Function Load() As IList(Of LibraryV2.Notifications.NotificationDTO) _
    Implements INotificationsPersistence.Load
        ' The path is taken outside the Try with a null-conditional call. This lets the Catch log
        ' message use it even when the file object is Nothing.
        Dim notificationFilePath As String = _
            _notificationFile?.FullName
        Try
            If Not _notificationFile.Exists Then
                Log.Warning($"{notificationFilePath} does not exist")
                Return New List(Of LibraryV2.Notifications.NotificationDTO)
            End If
            Dim loadedNotifications As List(Of LibraryV2.Notifications.NotificationDTO) =
                _serializationService.LoadFrom(Of List(Of LibraryV2.Notifications.NotificationDTO))(notificationFilePath)
            If loadedNotifications Is Nothing OrElse Not loadedNotifications.Any Then
                Log.Warning($"{notificationFilePath} is empty") : Return New List(Of LibraryV2.Notifications.NotificationDTO)
            End If
            Return loadedNotifications
        Catch e As Exception
            Log.Fatal($"couldn't load {notificationFilePath}", e)
            Return New List(Of LibraryV2.Notifications.NotificationDTO)
        End Try
    End Function

    ''' <summary>
    ''' Unlike Load, there is no Try/Catch here, so serialization or IO exceptions reach the caller.
    ''' </summary>
    Public Sub Save(notifications As IList(Of LibraryV2.Notifications.NotificationDTO)) _
    Implements INotificationsPersistence.Save
        _serializationService.SaveTo(Of IList(Of LibraryV2.Notifications.NotificationDTO))(notifications, _notificationFile.FullName)
    End Sub
End Class
End Namespace
