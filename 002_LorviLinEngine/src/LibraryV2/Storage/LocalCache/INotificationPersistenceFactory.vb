' Builds a notifications persistence object bound to a given file path.
Option Strict On
Option Explicit On

Namespace LibraryV2.Storage.LocalCache
    Friend Interface INotificationPersistenceFactory
        Function CreateFrom(filePath As String) As INotificationsPersistence
    End Interface
End Namespace
