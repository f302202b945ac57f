Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.DateTimeProvider
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Notifications
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels.Notifications
    ''' <summary>
    ''' The notifications of the displayed libraries: those stored in each library root's
    ''' notification files, and one per pending replacement suggestion. Hidden ones are left out,
    ''' and the newest come first.
    ''' </summary>
    Public Class NotificationsViewModel
        Inherits NotifyPropertyChangedBase

        Private Shared ReadOnly NotificationFileNames As String() = {UpdatedItemNotification.UpdatedItemsFileName, AcceptedSuggestionNotification.AcceptedSuggestionsFilename}

        Private ReadOnly _localCache As ILocalCache
        Private ReadOnly _libraryRoots As IList(Of ILibraryRoot)
        Private ReadOnly _cachedNotificationsReader As ICachedNotificationsReader
        Private ReadOnly _suggestionsCacheHelper As ISuggestionsCacheHelper
        Private ReadOnly _dateTimeProvider As IDateTimeProvider = New SystemDateTimeProvider

        Public Event NotificationSelected(notification As NotificationViewModel)

        ''' <summary>
        ''' No library: no notification.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(localCache As ILocalCache, libraryRoots As IList(Of ILibraryRoot),
                       cachedNotificationsReader As ICachedNotificationsReader, suggestionsCacheHelper As ISuggestionsCacheHelper)
            _localCache = localCache
            _libraryRoots = libraryRoots
            _cachedNotificationsReader = cachedNotificationsReader
            _suggestionsCacheHelper = suggestionsCacheHelper
            Reinitialize()
        End Sub

        Public ReadOnly Property Notifications As New ObservableCollection(Of NotificationViewModel)

        Public ReadOnly Property UnreadCount As Integer
            Get
                Return Notifications.Where(Function(notification) Not notification.IsRead).Count()
            End Get
        End Property

        ''' <summary>
        ''' The command parameter is the notification view model; it is marked read first.
        ''' </summary>
        Public ReadOnly Property SelectNotificationCommand As ICommand = New ActionCommand(
            Sub(parameter)
                Dim notification = DirectCast(parameter, NotificationViewModel)
                notification.MarkAsRead()
                NotifyPropertyChanged(NameOf(UnreadCount))
                RaiseEvent NotificationSelected(notification)
            End Sub, True, "Library Pane select notification")

        Public Sub OnCacheUpdated(toAdd As List(Of ICachedStorageUnit), toDelete As List(Of ICachedStorageUnit))
            Reinitialize()
        End Sub

        Public Sub Reinitialize()
            Notifications.Clear()
            If _localCache Is Nothing Then Return
            _localCache.RefreshReadAndHiddenNotifications()

            Dim stored = From libraryRoot In _libraryRoots
                         From fileName In NotificationFileNames
                         Let unit = _localCache.GetCachedStorageUnit(libraryRoot.Path.Combine(fileName & JsonFilePublisher.ArchiveExtension).PathAsString)
                         From notification In _cachedNotificationsReader.GetCachedNotifications(unit)
                         Select notification
            Dim suggested = _suggestionsCacheHelper.GetAllSuggestions().Select(Function(suggestion) NotificationFactory.CreateFromSuggestion(suggestion.StoredItem))

            Dim shown = stored.Concat(suggested).
                Where(Function(notification) notification.IsVisibleForCurrentUser AndAlso
                          Not _localCache.HiddenNotifications.Any(Function(hidden) hidden.IsIdenticalTo(notification))).
                OrderByDescending(Function(notification) notification.TimeStamp)
            For Each notification In shown
                Notifications.Add(New NotificationViewModel(notification, _localCache, _dateTimeProvider, GetItemName(notification), AddressOf Reinitialize))
            Next
            NotifyPropertyChanged(NameOf(UnreadCount))
        End Sub

        ''' <summary>
        ''' The notification's Id is that of the stored item it is about; Nothing once that item
        ''' is gone.
        ''' </summary>
        Private Function GetItemName(notification As INotification) As String
            Return _localCache.GetCachedStorageUnitContainingStoredItem(notification.Id)?.GetStoredItem(notification.Id)?.Name
        End Function
    End Class
End Namespace
