' Represents a notice that a replacement suggestion was accepted, addressed to one recipient. It
' is shown only when that recipient matches the current Windows user name and carries no
' statistic. It converts to a DTO tagged ReplacementSuggestionAccepted, which NotificationFactory
' turns back into this class.
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Notifications
    Public Class AcceptedSuggestionNotification
        Inherits Notification
        Implements IStorableNotification

        Public ReadOnly Username As String
        Private ReadOnly _recipient As String

        ''' <summary>
        ''' Stored notifications of this kind go to the file named by AcceptedSuggestionsFilename.
        ''' </summary>
        Public ReadOnly Property StoredFileName As String = AcceptedSuggestionsFilename Implements IStorableNotification.StoredFileName

        Public Sub New(notificationDate As Date, id As String, username As String, recipient As String)
            MyBase.New(notificationDate, id)

            Me.Username = username
            Me._recipient = recipient
        End Sub

        Public Overrides ReadOnly Property IsVisibleForCurrentUser As Boolean
            Get
                ' Compares the stored recipient with the login name of the running process, so
                ' other users reading the same store never see it.
                Return _recipient = Environment.UserName
            End Get
        End Property

        Public Overrides ReadOnly Property Statistic As LorviLinActions = Nothing
        Public Overrides ReadOnly Property IsRelatedToAPendingSuggestion As Boolean = False

        Public Overrides Function ToDto() As NotificationDTO
            ' The recipient is written into the DTO so the visibility check still works after a
            ' round trip through the factory.
            Return New NotificationDTO(NotificationTypes.ReplacementSuggestionAccepted, Me.Username, Me._recipient, Me.TimeStamp, True, Me.Id)
        End Function

        Friend Const AcceptedSuggestionsFilename As String = "SuggestionAcceptedNotifications"
    End Class
End Namespace
