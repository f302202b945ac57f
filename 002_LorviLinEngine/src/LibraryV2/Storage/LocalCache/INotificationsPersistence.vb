' Loads or saves a whole list of NotificationDTO values in one call each.
Option Strict On
Option Explicit On

Imports LorviLin.Engine.LibraryV2.Notifications

Namespace LibraryV2.Storage.LocalCache
    Friend Interface INotificationsPersistence
        Function Load() As IList(Of NotificationDTO)
        Sub Save(notifications As IList(Of NotificationDTO))
    End Interface
End Namespace
