Imports Newtonsoft.Json
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Notifications
    Public Class CachedNotificationsReader
        Implements ICachedNotificationsReader

        ''' <summary>
        ''' Never throws. A missing storage unit, a missing file or any read or parse failure yields
        ''' an empty list.
        ''' </summary>
        Public Function GetCachedNotifications(localNotifications As ICachedStorageUnit) As List(Of INotification) Implements ICachedNotificationsReader.GetCachedNotifications
            If localNotifications Is Nothing Then
                Return New List(Of INotification)
            End If

            Try
                Dim targetDirectory As IO.DirectoryInfo = localNotifications.LocalFolder
                ' Single throws when the folder holds no file with this name or more than one.
                ' Either case ends in the catch below.
                Dim fileToRetrieve As IO.FileInfo = targetDirectory.GetFiles().Single(Function(f) f.Name = localNotifications.NameWithoutExtension & ".json")

                Dim jsonString As String = IO.File.ReadAllText(fileToRetrieve.FullName)
                Return ReadNotificationsFromString(jsonString)
            Catch ex As Exception
                ' One unreadable record, such as an unknown NotificationType, discards the whole
                ' file rather than only that record.
                Log.Error($"Failed to read cached notifications for library root {localNotifications.LibraryRoot.FriendlyName}: {ex.Message}")
                Return New List(Of INotification)
            End Try
        End Function

        ''' <summary>
        ''' Reads a json string into a list of Item. 
        ''' In case that some of the field are missing (Dates or Dictionnaries), the default value are set.
        ''' (no other check is done)
        ''' </summary>
        ''' <returns>The list of items that could be recovered, empty list otherwise</returns>
        Friend Shared Function ReadNotificationsFromString(json As String) As List(Of INotification)
            Dim serializationSettings As New JsonSerializerSettings With {
                .DefaultValueHandling = DefaultValueHandling.Populate
            }
            ' Every record goes through the factory, so an unknown type throws here and the
            ' exception reaches the caller.
            Dim dtoList = JsonConvert.DeserializeObject(Of List(Of NotificationDTO))(json)
            Return dtoList.Select(Function(notification) NotificationFactory.CreateFromDto(notification)).ToList()
        End Function
    End Class
End Namespace
