' Represents a pending replacement suggestion made by a user. It is visible to every user, records
' LibSuggestionNotification when read, and is flagged as tied to a pending suggestion.
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Notifications
    Public Class ReplacementSuggestionNotification
        Inherits Notification

        Public ReadOnly Username As String

        Public Sub New(notificationDate As Date, id As String, username As String)
            MyBase.New(notificationDate, id)

            Me.Username = username
        End Sub

        Public Overrides ReadOnly Property IsVisibleForCurrentUser As Boolean = True
        Public Overrides ReadOnly Property Statistic As LorviLinActions = LorviLinActions.LibSuggestionNotification
        Public Overrides ReadOnly Property IsRelatedToAPendingSuggestion As Boolean = True

        Public Overrides Function ToDto() As NotificationDTO
            ' No recipient is stored, because visibility does not depend on one.
            Return New NotificationDTO(NotificationTypes.ReplacementSuggestion, Me.Username, Nothing, Me.TimeStamp, True, Me.Id)
        End Function
    End Class
End Namespace
