' View model for a dialog that edits the tags of one or more library items. The typed tag,
' suggested-tag and delete commands change the shared Tags collection and set HasChanged.
' HasChanged is the condition for ConfirmCommand, which closes the dialog with a true result.
' Suggestions are computed from the local cache each time they are read, filtered by
' TagsSearchText.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels
Friend Class ManageTagsWindowViewModel
	Inherits NotifyPropertyChangedBase

	Private ReadOnly _localCache As ILocalCache

	''' <summary> The Tags of the elements to edit </summary>
	Public ReadOnly Property Tags As ITagsViewModel

	''' <summary> The number of items concerned by the changes in this window </summary>
	Public ReadOnly Property NumberOfItemsToUpdate As Integer

	''' <summary>
	''' Set by each editing command and never reset here, so Confirm stays enabled after any edit,
	''' even one that is later undone.
	''' </summary>
	Public HasChanged As Boolean

	''' <summary>
	''' The command parameter must be the dialog Window. It can only run once HasChanged is true.
	''' </summary>
	Public ReadOnly Property ConfirmCommand As ICommand = New ActionCommand(Sub(obj)
																				 Dim win = DirectCast(obj, Window)
																				 win.DialogResult = True
																				 win.Close()
																			 End Sub, Function(obj) Me.HasChanged,
																			 True, "Library Pane manage tags confirm")

	''' <summary>
	''' The command parameter must be the input TextBox. For example, " a " trims to "a", which is
	''' shorter than 2 characters, so it is ignored, as is a tag that is already present.
	''' </summary>
	Public ReadOnly Property AddCommand As ICommand = New ActionCommand(Sub(obj)
																			Dim tb = DirectCast(obj, TextBox)
																			Dim newTag As String = Trim(tb.Text)

																			If newTag.Length < 2 OrElse Tags.Contains(newTag) Then Return

																			Tags.Add(newTag)
																			TagsSearchText = ""
																			HasChanged = True
																			ShouldDisplayPopup = False
																		End Sub, True, "Library Pane manage tags add")


	Public ReadOnly Property AddSuggestedTagCommand As ICommand = New ActionCommand(Sub(tag)
																						Dim suggestedTag = DirectCast(tag, TagViewModel)
																						If suggestedTag IsNot Nothing Then
																							Tags.Add(suggestedTag.Name)
																							TagsSearchText = ""
																							ShouldDisplayPopup = False
																							HasChanged = True
																							' Raised directly because, when the search text was
																							' already empty, the setter returns early and would
																							' not refresh the list that should now drop the
																							' added tag.
																							NotifyPropertyChanged("SuggestedTags")
																						End If
																					End Sub, True, "Library Pane manage tags add suggested tag")


	Public ReadOnly Property DeleteCommand As ICommand = New ActionCommand(Sub(objTag)
																			   Dim tag = DirectCast(objTag, String)
																			   Tags.Remove(tag)
																			   HasChanged = True
																		   End Sub, True, "Library Pane manage tags delete")

	Private _tagsSearchText As String = ""
	Public Property TagsSearchText As String
		Get
			Return _tagsSearchText
		End Get
		Set(value As String)
			If _tagsSearchText = value Then Return
			_tagsSearchText = value
			NotifyPropertyChanged("TagsSearchText")
			' SuggestedTags depends on the search text, so bindings to it must be told to re-read
			' it.
			NotifyPropertyChanged("SuggestedTags")
		End Set
	End Property

	Public ReadOnly Property SuggestedTags As HashSet(Of TagViewModel)
		Get
			' Matching is a case-insensitive substring test, so "ab" matches "Labels". An empty
			' search text lists every cached tag not already on the items.
			Return (From tag As Tag In _localCache.Tags
					Where tag.Name.ToLower().Contains(TagsSearchText.ToLower()) AndAlso Tags.Contains(tag.Name) = False
					Select New TagViewModel(tag.Name)).OrderBy(Function(tag) tag.Name).ToHashSet()
		End Get
	End Property

	Public Property DefaultItemSelection As TagViewModel

	Private _shouldDisplayPopup As Boolean
	Public Property ShouldDisplayPopup As Boolean
		Get
			Return _shouldDisplayPopup
		End Get
		Set(value As Boolean)
			If _shouldDisplayPopup <> value Then
				_shouldDisplayPopup = value
				NotifyPropertyChanged("ShouldDisplayPopup")
			End If
		End Set
	End Property

	Sub New(tags As ITagsViewModel, localCache As ILocalCache, numberOfItemsToUpdate As Integer)
		If (tags Is Nothing) Then
			Throw New ArgumentNullException(NameOf(tags))
		End If
		Me.Tags = tags
		_localCache = localCache
		Me.NumberOfItemsToUpdate = numberOfItemsToUpdate
		' Tags must be assigned before this line, because SuggestedTags reads it to exclude tags
		' already present.
		Me.DefaultItemSelection = SuggestedTags.FirstOrDefault()
		Me.ShouldDisplayPopup = False
	End Sub

End Class
End Namespace
