' Builds concrete notification objects either from stored DTOs or from a suggestion slide deck, so
' callers only deal with INotification.
Namespace LibraryV2.Notifications
    Public Class NotificationFactory
        Public Shared Function CreateFromDto(notificationDto As NotificationDTO) As INotification
            Dim notificationId = notificationDto.Id
            Dim notificationDate = notificationDto.NotificationDate
            Dim recipient = notificationDto.Recipient
            Dim userName = notificationDto.Username

            ' The DTO's NotificationType picks the class, and fields that class does not use are
            ' dropped, for example the recipient for ItemUpdated.
            Select Case notificationDto.NotificationType
                Case NotificationTypes.ItemUpdated
                    Return New UpdatedItemNotification(notificationDate, notificationId)
                Case NotificationTypes.ReplacementSuggestion
                    Return New ReplacementSuggestionNotification(notificationDate, notificationId, userName)
                Case NotificationTypes.ReplacementSuggestionAccepted
                    Return New AcceptedSuggestionNotification(notificationDate, notificationId, userName, recipient)
                Case Else
                    ' Through CachedNotificationsReader, this exception stops the whole list, and
                    ' the reader's catch then returns an empty list.
                    Throw New ArgumentException($"Notification type unknown: {notificationDto.NotificationType}")
            End Select

        End Function

        Public Shared Function CreateFromSuggestion(suggestion As Storage.PowerPoint.SlideDeck.IStoredSuggestionSlideDeck) As INotification
            ' The suggestion's target id becomes the notification id, its last editor becomes the
            ' username, and its last modification date becomes the timestamp.
            Return New ReplacementSuggestionNotification(suggestion.LastModificationDate, suggestion.SuggestionTargetId, suggestion.LastEditor)
        End Function
    End Class
End Namespace
