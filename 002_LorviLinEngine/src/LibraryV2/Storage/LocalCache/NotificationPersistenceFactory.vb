' Creates a JSON-file notification persistence for a given path. Each call wraps the path in a new
' LocalFile and shares the one injected serialization service. The cross-application proxy calls
' it once per application.
Imports LorviLin.Common.Serialization

Namespace LibraryV2.Storage.LocalCache
Friend Class NotificationPersistenceFactory
    Implements INotificationPersistenceFactory

    Private ReadOnly _jsonFileSerializationService As IFileSerializationService

    Public Sub New(jsonFileSerializationService As IFileSerializationService)
        _jsonFileSerializationService = jsonFileSerializationService
    End Sub

    Public Function CreateFrom(filePath As String) As INotificationsPersistence Implements INotificationPersistenceFactory.CreateFrom
        Return New NotificationsPersistence(
            _jsonFileSerializationService,
            New Common.FileOrFolder.LocalFile(filePath))
    End Function
End Class
End Namespace
