' Wraps one notification for display in the library pane. On construction it decides IsRead by
' checking whether the local cache's read list holds an identical notification. The title and
' description are chosen from the notification's exact runtime type, and the label joins a
' readable date with the title. MarkAsRead and Delete add the notification to the cache's read or
' hidden list and save that list. Delete then invokes the callback it was given.
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.DateTimeProvider
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Language.Messages
Imports LorviLin.Common.ParameterValidator
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Notifications
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels.Notifications
    Public Class NotificationViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _localCache As ILocalCache
        Private ReadOnly _dateTimeProvider As IDateTimeProvider
        Private ReadOnly _cleanHiddenNotificationsCallback As Action

        Public Sub New(notification As INotification,
                       localCache As ILocalCache,
                       dateTimeProvider As IDateTimeProvider,
                       itemName As String,
                       cleanHiddenNotificationsCallback As Action)
            _Notification = notification
            _ItemName = itemName
            _localCache = localCache
            _dateTimeProvider = dateTimeProvider

            ' Is Read ?
            IsRead = _localCache.ReadNotifications.Any(Function(n) n.IsIdenticalTo(notification))

            _cleanHiddenNotificationsCallback = cleanHiddenNotificationsCallback
        End Sub

        Public ReadOnly Property Notification As INotification

        Private ReadOnly Property Title As String
            Get
                ' Matching uses the exact runtime type, so a subclass of these types falls to Case
                ' Else and yields Nothing.
                Select Case Notification.GetType()
                    Case GetType(UpdatedItemNotification)
                        Return Messages.LibraryV2.UI.NotificationItemUpdated
                    Case GetType(ReplacementSuggestionNotification)
                        Return Messages.LibraryV2.UI.NotificationReplacementSuggestion
                    Case GetType(AcceptedSuggestionNotification)
                        Return Messages.LibraryV2.UI.AcceptedReplacementSuggestion
                    Case Else
                        Return Nothing
                End Select
            End Get
        End Property

        Public ReadOnly Property NotificationLabel As String
            Get
                Return $"{GetReadableDate(Notification.TimeStamp, _dateTimeProvider.Now())}{Messages.Instance.Common.Colon} {Title}"
            End Get
        End Property

        ''' <summary>
        ''' A timestamp on the same calendar day shows only its time, e.g. 09:30 viewed at 14:00
        ''' that day. A timestamp later than now, even on another day, also shows only its time.
        ''' Anything older is formatted through NotificationDateMessage with a relative age from
        ''' ReadableDateAgoFrom.
        ''' </summary>
        Friend Shared Function GetReadableDate(notificationDateTime As Date, currentLocalDateTime As Date) As String
            If notificationDateTime.Date = currentLocalDateTime.Date OrElse
               notificationDateTime > currentLocalDateTime Then
                Return _
                    notificationDateTime.ToShortTime()
            End If

            Return _
                String.Format(Messages.LibraryV2.UI.NotificationDateMessage,
                              notificationDateTime.ReadableDateAgoFrom(currentLocalDateTime))
        End Function

        Public ReadOnly Property NotificationDescription As String
            Get
                Select Case Notification.GetType()
                    Case GetType(UpdatedItemNotification)
                        Return Messages.LibraryV2.UI.NotificationItemLabel & ItemName
                    Case GetType(ReplacementSuggestionNotification)
                        ' Produces two lines joined by vbCrLf: the user label with the suggester's
                        ' username, then the item label with ItemName.
                        Return Messages.LibraryV2.UI.NotificationUserLabel & DirectCast(Notification, ReplacementSuggestionNotification).Username & vbCrLf &
                               Messages.LibraryV2.UI.NotificationItemLabel & ItemName
                    Case GetType(AcceptedSuggestionNotification)
                        Return Messages.LibraryV2.UI.NotificationAdminLabel & DirectCast(Notification, AcceptedSuggestionNotification).Username & vbCrLf &
                               Messages.LibraryV2.UI.NotificationItemLabel & ItemName
                    Case Else
                        Return Nothing
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Set only by the constructor, from the name the caller supplies.
        ''' </summary>
        Private ReadOnly Property ItemName As String

        Public Property IsRead As Boolean

        Public Sub MarkAsRead()
            ' The guard keeps repeated calls from adding duplicate entries to the read list and
            ' saving again.
            If IsRead Then
                Return
            End If

            _localCache.ReadNotifications.Add(Notification)
            _localCache.SaveReadNotifications()
            ' IsRead is an auto property whose setter raises no notification, so the change is
            ' announced explicitly below.
            IsRead = True

            NotifyPropertyChanged("IsRead")
        End Sub

        Public ReadOnly Property DeleteCommand As ICommand =
                New ActionCommand(AddressOf Delete, True, "Delete Notification")

        ''' <summary>
        ''' The callback runs only after the hidden list has been updated and saved.
        ''' </summary>
        Private Sub Delete()
            _localCache.HiddenNotifications.Add(Notification)
            _localCache.SaveHiddenNotifications()
            _cleanHiddenNotificationsCallback.Invoke()
        End Sub

        Public Function GetCachedStorageUnit() As ICachedStorageUnit
            ' Uses the notification's Id as a stored item id to find the containing cached unit.
            Return _localCache.GetCachedStorageUnitContainingStoredItem(Notification.Id)
        End Function
    End Class
End Namespace
