' Represents an update to a library item with no user attached. It is shown to all users, records
' SmartSearched when read, and is stored in the file named by UpdatedItemsFileName.
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Notifications
    Public Class UpdatedItemNotification
        Inherits Notification
        Implements IStorableNotification

        ''' <summary>
        ''' Check if a notification should be displayed for the current user
        ''' => at the moment always the case
        ''' </summary>
        Public Overrides ReadOnly Property IsVisibleForCurrentUser As Boolean = True

        Public ReadOnly Property StoredFileName As String = UpdatedItemsFileName Implements IStorableNotification.StoredFileName

        Public Overrides ReadOnly Property Statistic As LorviLinActions = LorviLinActions.SmartSearched
        Public Overrides ReadOnly Property IsRelatedToAPendingSuggestion As Boolean = False

        Public Sub New(notificationDate As Date, id As String)
            MyBase.New(notificationDate, id)
        End Sub

        Public Overrides Function ToDto() As NotificationDTO
            ' Username and recipient are Nothing, and CreateFromDto rebuilds this class for
            ' ItemUpdated from id and date alone.
            Return New NotificationDTO(NotificationTypes.ItemUpdated, Nothing, Nothing, Me.TimeStamp, True, Me.Id)
        End Function

        Friend Const UpdatedItemsFileName As String = "Notifications"
    End Class
End Namespace
