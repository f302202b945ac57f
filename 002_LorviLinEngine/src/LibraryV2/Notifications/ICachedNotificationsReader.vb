' Reads the notifications cached in a given local storage unit into a list.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Notifications
    Public Interface ICachedNotificationsReader
        Function GetCachedNotifications(localNotifications As ICachedStorageUnit) As List(Of INotification)
    End Interface
End Namespace
