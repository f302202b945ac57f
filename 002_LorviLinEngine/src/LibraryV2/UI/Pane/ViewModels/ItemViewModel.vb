' Backs one library item shown in the pane. The constructor copies display data from a cached
' stored item, and the class exposes WPF commands for favorites, rename, edit, delete, tags, user
' notification and cache browsing. It raises events that the hosting explorer handles. Subclasses
' supply the type name, the stats action kinds, the insert command and the editor, and rename,
' edit, delete and tag management all work through CreateEditor on CachedItem. Most commands first
' close the attached popup and the context menu through PrecededBy, so those overlays are gone
' before any dialog opens.
Imports System.IO
Imports System.Windows.Input
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.UI.UserPrompts.Warnings
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.LibraryV2.Notifications
Imports LorviLin.Engine.LibraryV2.LibraryFavorites.Serialization
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Publish.Edition
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.Shape
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.TagsManagement
Imports LorviLin.Engine.LibraryV2.UI.ActionCommands
Imports LorviLin.Engine.LibraryV2.UI.EditionUI
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel.Explorer
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels
<System.Reflection.Obfuscation(Exclude:=True, Feature:="default", ApplyToMembers:=False)>
Public MustInherit Class ItemViewModel
	Inherits LorviLin.Common.Wpf.NotifyPropertyChangedBase
	Implements LorviLin.Engine.Tools.UI.WPF.IDroppableItem, ISortableItem, IPopupViewModelSource

	''' <summary>
	''' Used in the admin command descriptions, so "Rename {0}" becomes "Rename " followed by this
	''' value.
	''' </summary>
	Protected MustOverride ReadOnly Property TypeName As String
	Public Property Name As String Implements ISortableItem.Name
	Public Property FriendlyPath As String
	Public Property LastEditor As String
	Public Property Tags As String

	''' <summary>
	''' Formats with the localized day pattern; ModificationDate is already converted to local time
	''' in the constructor.
	''' </summary>
	Public ReadOnly Property ModificationDateDay As String
		Get
			Return ModificationDate.ToString(LorviLin.Common.Language.UiMessages.DateTimeMessages.DayFormat)
		End Get
	End Property

	Public ReadOnly Property ModificationDateTime As String
		Get
			Return ModificationDate.ToString(LorviLin.Common.Language.UiMessages.DateTimeMessages.TimeFormat)
		End Get
	End Property

	Public Property ModificationDate As Date
	Public ReadOnly Property UserIsAdmin As Boolean
	Public ReadOnly Property IsEditable As Boolean
	''' <summary>
	''' Resolved from the Ninject kernel in the constructor; IsFavorite reads through it on every
	''' access, so favorite state is not cached in this object.
	''' </summary>
	Private ReadOnly _favoriteRepository As IFavoritesRepository

	''' <summary>
	''' The getter asks the repository by stored item id each time. The setter writes to the
	''' repository, then raises IsFavoriteChanged before the property-changed notification. The
	''' constructor assigns this property, so the setter also runs once at construction.
	''' </summary>
	Public Property IsFavorite As Boolean
		Get
			Return _favoriteRepository.IsAFavorite(CachedItem.StoredItem.Id)
		End Get
		Set(value As Boolean)
			If value Then
				_favoriteRepository.AddToFavorites(CachedItem)
			Else
				_favoriteRepository.RemoveFromFavorites(CachedItem)
			End If
			RaiseEvent IsFavoriteChanged(Me)
			NotifyPropertyChanged("IsFavorite")
		End Set
	End Property

	''' <summary>
	''' Lazily filled thumbnail bytes, loaded through _thumbnailGetter on first access.
	''' </summary>
	Private _thumbnailData As Byte()
	Private ReadOnly _thumbnailGetter As Func(Of Byte())
	''' <summary>
	''' Check lists handed to the rename, delete and tag-management admin commands.
	''' </summary>
	Private ReadOnly Property RenameChecks As LorviLin.Engine.Tools.IEngineCheckList = Nothing
	Private ReadOnly Property DeleteChecks As LorviLin.Engine.Tools.IEngineCheckList = Nothing
	Private ReadOnly Property ManageTagsChecks As LorviLin.Engine.Tools.IEngineCheckList = Nothing
	''' <summary>
	''' Overridable so subclasses can supply edit checks and options; the options are also passed to
	''' the delete command.
	''' </summary>
	Protected Overridable ReadOnly Property EditChecks As LorviLin.Engine.Tools.IEngineCheckList = Nothing
	Protected Overridable ReadOnly Property EditDeleteCommandOptions As LibraryActionOptions = Nothing

	Public Property IsContextMenuOpen As Boolean
		Get
			Return _isContextMenuOpen
		End Get
		Set(value As Boolean)
			' All property notifications are raised before the new state is stored, so bindings
			' re-read values such as IsFavorite whenever the menu opens or closes.
			RefreshProperties()
			_isContextMenuOpen = value
			NotifyPropertyChanged("IsContextMenuOpen")
		End Set
	End Property

	Public Overridable ReadOnly Property Thumbnail As ThumbnailViewModel
		Get
			' A new view model is built on every read, but the bytes come from the ThumbnailData
			' cache, so the stored item is not queried again.
			Return New ThumbnailViewModel(True, ThumbnailData, False, False, False, False)
		End Get
	End Property

	Private ReadOnly Property ThumbnailData As Byte()
		Get
			' If the getter returns Nothing, the field stays Nothing and the getter runs again on
			' the next read.
			If _thumbnailData Is Nothing Then
				_thumbnailData = _thumbnailGetter.Invoke()
			End If
			Return _thumbnailData
		End Get
	End Property

	Public Property CachedItem As ICache(Of IStoredItem)

	''' <summary>
	''' Derived on each call from the cached storage unit, so it tracks whatever CachedItem
	''' currently holds.
	''' </summary>
	Friend ReadOnly Property LibraryRoot As ILibraryRoot
		Get
			Return CachedItem.CachedStorageUnit.LibraryRoot
		End Get
	End Property

	Private _isSelected As Boolean

	Public Property IsSelected As Boolean
		Get
			Return _isSelected
		End Get
		Set(value As Boolean)
			' Acts only on a real change. Selected is raised only when the item becomes selected,
			' before the property notification, while deselection only notifies.
			If Not (_isSelected = value) Then
				_isSelected = value
				If value Then
					RaiseEvent Selected(Me)
				End If
				NotifyPropertyChanged("IsSelected")
			End If
		End Set
	End Property

	Public Event Selected(item As ItemViewModel)

	Public Event IsFavoriteChanged(item As ItemViewModel)

	''' <summary>
	''' Order matters here: the repository must exist before IsFavorite is assigned, and CachedItem
	''' must be set before Tags and LibraryRoot, which read it.
	''' </summary>
	Public Sub New(item As ICache(Of IStoredItem), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
		_favoriteRepository = NinjectHelpers.NinjectKernel.[Get](Of IFavoritesRepository)()
		CachedItem = item
		Name = item.StoredItem.Name
		LastEditor = item.StoredItem.LastEditor
		IsFavorite = _favoriteRepository.IsAFavorite(item.StoredItem.Id)
		Tags = GetTags(CachedItem.StoredItem)
		' Thumbnail retrieval is deferred until the thumbnail is first displayed.
		_thumbnailGetter = Function() item.StoredItem.Thumbnail
		FriendlyPath = item.CachedStorageUnit.LibraryRoot.ComputeFriendlyPath(item.CachedStorageUnit.DistantPath.PathAsString)
		' Converted to local time so the day and time strings show the user's local values.
		ModificationDate = item.StoredItem.LastModificationDate.ToLocalTime()
		_UserIsAdmin = LibraryRoot.Accessibility.UserIsAdmin
		' Items whose library root path is an Azure blob storage path are marked as not editable.
		_IsEditable = Not PathHelper.IsAzureBlobStoragePath(item.CachedStorageUnit.LibraryRoot.Path.PathAsString)
		Me.AttachedPopupWindowDisplayer = attachedPopupWindowDisplayer
		' These commands are created once per instance, and each one closes the popup and the
		' context menu before running.
		_ShowSuggestionsCommand = New ActionCommand(AddressOf ShowSuggestions, True, "Library Pane item show suggestions").PrecededBy(Sub() ClosePopupAndContextMenu())
		_ViewSourcesCommand = New ActionCommand(AddressOf ViewSources, True, "Library Pane item view linked deck sources").PrecededBy(Sub() ClosePopupAndContextMenu())
		_ViewDependentCommand = New ActionCommand(AddressOf ViewDependent, True, "Library Pane item view dependent decks").PrecededBy(Sub() ClosePopupAndContextMenu())
	End Sub

	Public MustOverride Function CreateDropZone() As RectangleDropOverlay Implements IDroppableItem.CreateDropZone

	Public MustOverride Function CreateEditor() As IStorageUnitEditor

	''' <summary>
	''' Flips the state through the property, which writes the repository and raises events. The
	''' toaster appears only when a favorite is added, and the tracked action matches the new state.
	''' </summary>
	Private Sub ToggleFavorite()
		IsFavorite = Not IsFavorite
		If IsFavorite Then
			LibraryV2PaneHostForm.DisplayFavoriteInsertedToaster()
		End If
		Dim mustInsertAction As LorviLinActions = If(IsFavorite, LorviLinActions.LibAddFavorites, LorviLinActions.LibRemoveFavorites)
		StatsTracker.TrackSingleAction(mustInsertAction)
	End Sub

	Protected ReadOnly AttachedPopupWindowDisplayer As AttachedPopupWindowDisplayer
	'This private field is used in the IsContextMenuOpen property instead of having to use it as a backing store, otherwise the state is not preserved between call.
	Private _isContextMenuOpen As Boolean

	''' <summary>
	''' Only the context menu is closed first; the popup is left as it is.
	''' </summary>
	Public ReadOnly Property ToggleFavoriteCommand As ICommand = New ActionCommand(AddressOf ToggleFavorite, True, "ActionCommand").PrecededBy(Sub() CloseContextMenu())

	''' <summary>
	''' Base default is Nothing; subclasses override to provide the command.
	''' </summary>
	Public Overridable ReadOnly Property SuggestCommand As ICommand
		Get
			Return Nothing
		End Get
	End Property

	Public Overridable ReadOnly Property InsertIntoNewPresCommand As ICommand
		Get
			Return Nothing
		End Get
	End Property

	Private _SuggestionsCount As Integer = 0
	''' <summary>
	''' Base value stays 0; subclasses override to report a count.
	''' </summary>
	Public Overridable ReadOnly Property SuggestionsCount As Integer
		Get
			Return _SuggestionsCount
		End Get
	End Property

	Public ReadOnly Property ShowSuggestionsCommand As ICommand
	Public Event ShowSuggestionsEvent(originalItemId As String)
	''' <summary>
	''' Ask the explorer to show the suggestions
	''' </summary>
	Private Sub ShowSuggestions()
		' Passes the stored item id; the explorer's handler decides what to show.
		RaiseEvent ShowSuggestionsEvent(CachedItem.StoredItem.Id)
	End Sub

	Public ReadOnly Property ViewSourcesCommand As ICommand

	Public Event ViewSourcesEvent(linkedDeckId As String)
	''' <summary>
	''' Ask the explorer to show the linked deck sources
	''' </summary>
	Private Sub ViewSources()
		CloseContextMenu()
		RaiseEvent ViewSourcesEvent(CachedItem.StoredItem.Id)
	End Sub

	Public ReadOnly Property ViewDependentCommand As ICommand

	Public Event ViewDependentEvent(sourceDeckId As String)
	''' <summary>
	''' Ask the explorer to show the dependent decks
	''' </summary>
	Private Sub ViewDependent()
		RaiseEvent ViewDependentEvent(CachedItem.StoredItem.Id)
	End Sub

	Public Overridable ReadOnly Property InsertAndResizeSlidesCommand As ICommand
		Get
			Return Nothing
		End Get
	End Property

	Public Overridable ReadOnly Property ChooseSlidesToInsertCommand As ICommand
		Get
			Return Nothing
		End Get
	End Property

	Public MustOverride ReadOnly Property InsertCommand As ICommand
	Protected MustOverride ReadOnly Property DeleteActionType As LorviLinActions
	Protected MustOverride ReadOnly Property RenameActionType As LorviLinActions

	''' <summary>
	''' A new AdminCommand is built on every read and gated by UserIsAdmin. The flow prompts for a
	''' name, records the item, renames it through the editor and then tracks the rename action.
	''' </summary>
	Public Overridable ReadOnly Property RenameCommand As ICommand
		Get
			Return New LorviLin.Engine.LibraryV2.UI.ActionCommands.AdminCommand(
				Async Function()
					' GetNewItemName returns the current name when the dialog is canceled, so only
					' a null or empty result skips the rename.
					Dim newName = GetNewItemName()
					If Not String.IsNullOrEmpty(newName) Then
						LastPublishAction.RecordActionOnItem(CachedItem.StoredItem.Id, CachedItem.CachedStorageUnit.DistantPath, True)
						Await DoRenameAsync(newName)
						StatsTracker.TrackSingleAction(RenameActionType)
					End If
				End Function,
				String.Format("Rename {0}", TypeName), UserIsAdmin, RenameChecks, Nothing) _
	   .PrecededBy(Sub() ClosePopupAndContextMenu())
		End Get
	End Property
	Protected MustOverride ReadOnly Property EditActionType As LorviLinActions

	''' <summary>
	''' Runs only after the warning is confirmed, then records the item, replaces it through the
	''' editor and tracks the edit action.
	''' </summary>
	Public Overridable ReadOnly Property EditCommand As ICommand
		Get
			Return New LorviLin.Engine.LibraryV2.UI.ActionCommands.AdminCommand(
				Async Function()
					If UserConfirmsEdition() Then
						LastPublishAction.RecordActionOnItem(CachedItem.StoredItem.Id, CachedItem.CachedStorageUnit.DistantPath, True)
						Await DoEditAsync()
						StatsTracker.TrackSingleAction(EditActionType)
					End If
				End Function,
				String.Format("Edit {0}", TypeName), UserIsAdmin, EditChecks, EditDeleteCommandOptions) _
	   .PrecededBy(Sub() ClosePopupAndContextMenu())
		End Get
	End Property

	''' <summary>
	''' Confirmation, recording of the node to select and stats tracking all happen inside
	''' ConfirmAndDeleteAsync.
	''' </summary>
	Public ReadOnly Property DeleteCommand As ICommand
		Get
			Return New LorviLin.Engine.LibraryV2.UI.ActionCommands.AdminCommand(
				Async Function()
					Await ConfirmAndDeleteAsync()
				End Function,
				String.Format("Delete {0}", TypeName), UserIsAdmin, DeleteChecks, EditDeleteCommandOptions) _
	  .PrecededBy(Sub() ClosePopupAndContextMenu())
		End Get
	End Property

	Public ReadOnly Property ManageTagsCommand As ICommand
		Get
			Return New LorviLin.Engine.LibraryV2.UI.ActionCommands.AdminCommand(
				Async Function()
					' No confirmation is asked; the item is recorded before the tag editor opens.
					LastPublishAction.RecordActionOnItem(CachedItem.StoredItem.Id, CachedItem.CachedStorageUnit.DistantPath, True)
					Await ManageTagsAsync()
				End Function,
				String.Format("Manage Tags on {0}", TypeName), UserIsAdmin, ManageTagsChecks, Nothing) _
  .PrecededBy(Sub() ClosePopupAndContextMenu())
		End Get
	End Property

	''' <summary>
	''' Builds a fresh sender with the local cache and a notifications reader on each execution,
	''' sends the notification to the item's library root and then shows an information message.
	''' </summary>
	Public ReadOnly Property NotifyUsersCommand As ICommand
		Get
			Return New LorviLin.Engine.LibraryV2.UI.ActionCommands.AdminCommand(
				Async Function()
					Dim localCache = NinjectHelpers.NinjectKernel.[Get](Of ILocalCache)()
					Dim notificationsReader = New CachedNotificationsReader()
					Dim notificationSender = New NotificationSender(localCache, notificationsReader)
					' The timestamp is stored in UTC.
					Dim notification = New UpdatedItemNotification(DateTime.Now.ToUniversalTime(), CachedItem.StoredItem.Id)
					Await notificationSender.SendNotificationAsync(notification, LibraryRoot)
					NotificationSender.ShowNotificationInformation()
				End Function,
				String.Format("Notify library users on {0}", CachedItem.StoredItem.Name),
				UserIsAdmin, Nothing, Nothing) _
  .PrecededBy(Sub() ClosePopupAndContextMenu())
		End Get
	End Property

	Public ReadOnly Property ShowInCacheCommand As ICommand
		Get
			' For shapes, the command targets the data file inside the cache folder; for other
			' items it targets the folder itself, which the first argument marks as True.
			Dim cacheFolder = CachedItem.GetCacheFolder().ToStructuredPath()
			Dim item As IStoredShape = TryCast(CachedItem.StoredItem, IStoredShape)
			If item IsNot Nothing Then
				Dim pptFileInCache = cacheFolder.Combine(item.DataFileName)
				Return ExplorerCommandFactory.CreateShowInCacheCommand(False, pptFileInCache).PrecededBy(Sub() ClosePopupAndContextMenu())
			Else
				Return ExplorerCommandFactory.CreateShowInCacheCommand(True, cacheFolder).PrecededBy(Sub() ClosePopupAndContextMenu())
			End If
		End Get
	End Property

	''' <summary>
	''' The name is trimmed first, so "  Q3 deck " is stored as "Q3 deck".
	''' </summary>
	Public Function DoRenameAsync(itemName As String) As Task
		Dim cleanNewName = itemName.Trim()
		Return CreateEditor().RenameAsync(CachedItem, cleanNewName)
	End Function

	''' <summary>
	''' Friend so that callers deleting outside ConfirmAndDeleteAsync can still track the delete
	''' action.
	''' </summary>
	Friend Sub SendDeleteStat()
		StatsTracker.TrackSingleAction(DeleteActionType)
	End Sub

	Public Async Function ConfirmAndDeleteAsync() As Task
		If UserConfirmsDeletion() Then
			' The storage unit's distant path is recorded as the node to select before the delete
			' runs.
			LastPublishAction.RecordNodeToBeSelectedAfterAction(CachedItem.CachedStorageUnit.DistantPath, True)
			Await DoDeleteAsync()
			SendDeleteStat()
		End If
	End Function

	''' <summary>
	''' Each call creates a new editor from the subclass.
	''' </summary>
	Public Async Function DoDeleteAsync() As Task
		Await CreateEditor().DeleteAsync(CachedItem)
	End Function

	Public Async Function DoEditAsync() As Task
		Await CreateEditor().ReplaceAsync(CachedItem)
	End Function

	''' <summary>
	''' With a window, the editor lets the user choose how the selection replaces the item.
	''' </summary>
	Public Async Function DoReplaceAsync(withWindow As Boolean) As Task
		' Without a window, this takes the same replace path as editing, but with no confirmation,
		' recording or stats.
		If withWindow Then
			Await CreateEditor().ReplaceWithWindowAsync(CachedItem, New Tools.UI.Validation.Requirements.RequirementsSequence())
		Else
			Await DoEditAsync()
		End If
	End Function

	''' <summary>
	''' The id of the stored item shown.
	''' </summary>
	Public ReadOnly Property ItemId As String
		Get
			Return CachedItem.StoredItem.Id
		End Get
	End Property

	Private Async Function ManageTagsAsync() As Task
		Await CreateEditor().ManageTagsAsync(CachedItem)
	End Function

	''' <summary>
	''' Mouse enter shows a popup that is not fixed; mouse leave closes it only if it is still not
	''' fixed, so a fixed popup survives leaving the item.
	''' </summary>
	Public ReadOnly Property ShowPreviewCommand As ICommand = New ActionCommand(AddressOf ShowPopup, True, "Show popup on mouse enter")

	Public ReadOnly Property HidePreviewCommand As ICommand = New ActionCommand(AddressOf HidePopup, True, "Hide popup on mouse leave")

	Private Sub ShowPopup()
		AttachedPopupWindowDisplayer.ShowNotFixedPopup(Me)
	End Sub

	Private Sub HidePopup()
		AttachedPopupWindowDisplayer.ClosePopupIfNotFixed()
	End Sub

	Public Sub Drop() Implements IDroppableItem.Drop
		' Dropping runs the subclass insert command with no parameter.
		InsertCommand.Execute(Nothing)
	End Sub

	Public Sub RefreshProperties()
		NotifyAllPropertiesChanged()
	End Sub

	Private Function GetNewItemName() As String
		' The box is prefilled with NameEvenIfEmpty.
		Dim newNameBox = InputBox.CreateFrom(Messages.LibraryV2.UI.Rename, Messages.LibraryV2.UI.EnterNewItemName, CachedItem.StoredItem.NameEvenIfEmpty, 0, Nothing)
		newNameBox.SaferShowDialogWithOwner(Nothing)
		' Cancel yields the existing name rather than an empty string.
		Return If(newNameBox.Canceled, CachedItem.StoredItem.NameEvenIfEmpty, newNameBox.Input)
	End Function

	''' <summary>
	''' Overridable so subclasses can change the wording or the confirmation rule.
	''' </summary>
	Protected Overridable Function UserConfirmsDeletion() As Boolean
		Return UserConfirmsAction(Messages.LibraryV2.UI.WarningBeforeDeleteMessage, Messages.LibraryV2.UI.WarningBeforeDeleteTitle)
	End Function

	Protected Overridable Function UserConfirmsEdition() As Boolean
		Return UserConfirmsAction(Messages.LibraryV2.UI.WarningBeforeEditMessage, Messages.LibraryV2.UI.WarningBeforeEditTitle)
	End Function

	Private Function UserConfirmsAction(message As String, title As String) As Boolean
		Dim itemName = CachedItem.StoredItem.Name
		' The message's {0} placeholder is replaced by the item name.
		Dim confirmMessage = String.Format(message, itemName)
		Dim lorviLinUserPrompt = NinjectHelpers.NinjectKernel.[Get](Of IUserPromptService)()
		Dim warning = lorviLinUserPrompt.Warn(New UserWarningParameters(title, confirmMessage).WithCustomConfirmButtonText(Messages.Common2.Confirm))
		' Only an explicit Confirmation returns True; any other choice, including closing the
		' prompt, returns False.
		Return warning = LorviLin.Engine.Tools.LorviLinTheme.Windows.Message.UserChoices.Confirmation
	End Function

	''' <summary>
	''' Returns a new popup view model wrapping this item on each call.
	''' </summary>
	Public Function GetPopupViewModel() As LorviLin.Engine.LibraryV2.UI.Pane.Views.IAttachedPopupViewModel Implements IPopupViewModelSource.GetPopupViewModel
		Return New LorviLin.Engine.LibraryV2.UI.Pane.Views.ItemPopupViewModel(Me)
	End Function

	''' <summary>
	''' Synchronize tags between the stored item and the tag repository, then return the tags on the stored item comma separated.
	''' </summary>
	''' <param name="storedItem">Stored shape whose tags must be displayed.</param>
	''' <returns>The list of the stored item's tags comma separated.</returns>
	Private Shared Function GetTags(storedItem As IStoredItem) As String
		' The synchronization view model is built from the raw tags. Null tags give vbNullString,
		' and otherwise the tags are joined, so tags "sales" and "2024" become "sales, 2024".
		Dim tagsModelSynchronization As TagsModelSynchronization = New TagsModelSynchronization()
		Dim tagsViewModel As ITagsViewModel = tagsModelSynchronization.CreateViewModel(storedItem.Tags)
		If storedItem.Tags Is Nothing Then
			Return vbNullString
		End If
		Return String.Join(", ", tagsViewModel.Tags.ToList())
	End Function

	Public Function BelongsToAVisibleLibrary() As Boolean
		' Visibility is read from the user settings singleton for this item's library root.
		Return LocalSettings.UserSettings.Instance.GetLibraryRootVisibility(LibraryRoot)
	End Function

	Public Event CloseContextMenuEvent()

	Protected Sub CloseContextMenu()
		' Setting the property refreshes all bindings; the event lets the view close the actual
		' menu.
		IsContextMenuOpen = False
		RaiseEvent CloseContextMenuEvent()
	End Sub

	Protected Sub ClosePopupAndContextMenu()
		CloseContextMenu()
		' The null-conditional call tolerates a Nothing displayer passed to the constructor.
		AttachedPopupWindowDisplayer?.ClosePopup()
	End Sub
End Class
End Namespace
