Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Notifications
    ''' <summary>
    ''' Subclasses must round-trip: ToDto has to write the NotificationType that
    ''' NotificationFactory.CreateFromDto maps back to the same class.
    ''' </summary>
    Public MustInherit Class Notification
        Implements INotification

        ''' <summary>
        ''' Check if a notification should be displayed for the current user
        ''' </summary>
        Public MustOverride ReadOnly Property IsVisibleForCurrentUser As Boolean Implements INotification.IsVisibleForCurrentUser

        Public ReadOnly Property Id As String Implements INotification.Id
        Public ReadOnly Property TimeStamp As Date Implements INotification.TimeStamp

        ''' <summary>
        ''' Statistic associated to the notification when it is read
        ''' </summary>
        Public MustOverride ReadOnly Property Statistic As LorviLinActions Implements INotification.Statistic

        ''' <summary>
        ''' Some pending suggestions are tracked through a generic system of notifications (such as the new and changed items)
        ''' and others through the suggestions (such as a replacement suggestion). This flag differentiates both cases
        '''
        ''' Only the notifications related to a pending suggestion should be stored in the user's notifications
        ''' </summary>
        Public MustOverride ReadOnly Property IsRelatedToAPendingSuggestion As Boolean Implements INotification.IsRelatedToAPendingSuggestion

        Public Sub New(notificationDate As Date, id As String)
            Me.TimeStamp = notificationDate
            Me.Id = id
        End Sub

        ''' <summary>
        ''' Identity is the exact runtime type plus TimeStamp and Id. Subclass fields such as
        ''' Username are not compared.
        ''' </summary>
        Public Function IsIdenticalTo(other As INotification) As Boolean Implements INotification.IsIdenticalTo
            If ReferenceEquals(Nothing, other) Then
                Return False
            End If

            If ReferenceEquals(Me, other) Then
                Return True
            End If

            ' A subclass instance never matches a base or sibling type, even when its Id and date
            ' are equal.
            If Not (Me.GetType() Is other.GetType()) Then
                Return False
            End If

            ' Date.Compare looks only at ticks, so two dates with equal ticks but different Kind
            ' count as equal.
            Return (Date.Compare(Me.TimeStamp, other.TimeStamp) = 0) _
                AndAlso (String.Equals(Me.Id, other.Id))
        End Function

        Public MustOverride Function ToDto() As NotificationDTO Implements INotification.ToDto
    End Class
End Namespace
