' View model for one item in a content source's result list. It wraps a preview tombstone and
' turns the given filter fields into metadata entries; the first entry's value becomes the title.
' It owns a thumbnail view model built from the tombstone's shape preview and generator. Selection
' changes go both to SelectionChanged subscribers and to the shared ISelectedItemsCount. The hover
' popup and the details dialog are each built from the same metadata list plus a fresh thumbnail
' copy of the current image bytes.
Imports System.Windows.Input
Imports LorviLin.Common.Logging
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.LibraryV2.ContentSources
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views
Imports LorviLin.Engine.LibraryV2.UI.Pane.Views.ContentSources
Imports LorviLin.Engine.PowerPoint.Tombstone.DynamicTombstones
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Class ContentItemViewModel
        Inherits HoverPopupTriggerViewModelBase
        Implements IPreparable

        ''' <summary>
        ''' Joins ConstrainedTextList values for display, so {"A", "B"} shows as "A, B".
        ''' </summary>
        Private Const ConstrainedTextListDisplaySeparator = ", "
        ''' <summary>
        ''' Metadata key read once in the constructor for the thumbnail format; if the key is
        ''' absent, the format is an empty string.
        ''' </summary>
        Private Const FormatKey As String = "format"

        Private ReadOnly _contentSourceFriendlyName As String
        Private ReadOnly _selectedItemsCount As ISelectedItemsCount
        Private ReadOnly _tombstone As TombstoneModel.PreviewTombstone
        Private ReadOnly _contentType As Services.ContentType
        ''' <summary>
        ''' Holds one entry per constructor field, in field order. Entry 0 doubles as title and
        ''' popup header; the rest become detail rows.
        ''' </summary>
        Private ReadOnly _metadata As List(Of MetadataEntryViewModel)
        Private _isSelected As Boolean

        Public Delegate Sub SelectionChangedEventHandler(item As ContentItemViewModel, isItemSelected As Boolean)

        Public ReadOnly Property ThumbnailViewModel As ContentItemThumbnailViewModel
        Public ReadOnly Property TombstoneGenerator As ITombstoneGenerator

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' Returning on an unchanged value means the event, the count refresh and the
                ' property notification fire only on a real change, so setting True twice is
                ' counted once.
                If _
                    value = _isSelected Then
                    Return
                End If
                _isSelected = value

                RaiseEvent SelectionChanged(Me, _isSelected)
                ' The argument is the negation of the new state, so a deselection passes True and
                ' a selection passes False.
                _selectedItemsCount.RefreshSelectedItemsCount(Not _isSelected)
                NotifyPropertyChanged("IsSelected")
            End Set
        End Property

        Public Property Title As String
        Public ReadOnly Property OpenDetailsWindowCommand As ICommand
        Public ReadOnly Property Id As ITombstoneID
            Get
                Return _tombstone.Id
            End Get
        End Property
        Public ReadOnly Property UnselectNextPagesCommand As ICommand = New ActionCommand(
                Sub()
                    ' While either Ctrl key is held, the command does nothing, and selections on
                    ' following pages are left as they are.
                    If Keyboard.IsKeyDown(Key.LeftCtrl) OrElse Keyboard.IsKeyDown(Key.RightCtrl) Then
                        Return
                    End If
                    _selectedItemsCount.UnselectNextPages()
                End Sub, False, "ActionCommand")

        Public ReadOnly Property FormatType As String
            Get
                Return ThumbnailViewModel.Format.ToUpperInvariant()
            End Get
        End Property

        Public Event SelectionChanged As SelectionChangedEventHandler

        Friend Sub New(
            tombstone As TombstoneModel.PreviewTombstone,
            contentType As Services.ContentType,
            fields As List(Of ContentRepository.FilteringModel.IField),
            tombstoneGenerator As ITombstoneGenerator,
            contentSourceFriendlyName As String,
            selectedItemsCount As ISelectedItemsCount, paneHost As IPaneHost)
            MyBase.New(paneHost)
            _TombstoneGenerator = tombstoneGenerator
            _contentSourceFriendlyName = contentSourceFriendlyName
            _selectedItemsCount = selectedItemsCount
            _tombstone = tombstone
            _contentType = contentType
            ' Order matters here. _tombstone must already be set because
            ' BuildMetadataEntryViewModel reads its metadata, and Title is read from _metadata
            ' right after.
            _metadata = fields.Select(AddressOf BuildMetadataEntryViewModel).ToList()
            Title = GetTombstoneName()
            ' Format is the value's ToString, so any stored type is accepted.
            Dim format As String = If( _
                tombstone.Metadata.ContainsKey(FormatKey), tombstone.Metadata(FormatKey).ToString, String.Empty)
            _ThumbnailViewModel = New ContentItemThumbnailViewModel(tombstone.Id, tombstone.ShapePreview,
                                                                    tombstoneGenerator, format)
            _OpenDetailsWindowCommand = New ActionCommand(AddressOf OpenDetailsWindow, True, "Content source open details window")
        End Sub

        Public Function GetPersistentData() As ShapePersistentData
            Dim tombstoneName = GetTombstoneName()
            ' Persists the current name from metadata rather than the Title property, which
            ' callers can overwrite.
            Return New ShapePersistentData(Id.Id, tombstoneName, _contentSourceFriendlyName, Id.Database,
                                           _tombstone.LastModificationDate)
        End Function

        Private Function GetTombstoneName() As String
            ' Yields Nothing when there are no fields or when the first field has no value on this
            ' tombstone.
            Return _metadata.FirstOrDefault?.Value?.ToString
        End Function

        Private Function BuildMetadataEntryViewModel(field As ContentRepository.FilteringModel.IField) _
            As MetadataEntryViewModel
            Dim value As Object = Nothing
            ' Missing keys leave value as Nothing, which then goes through the plain branch below.
            _tombstone.Metadata.TryGetValue(field.Name, value)
            ' Only non-null ConstrainedTextList values are reformatted. They are expected to be a
            ' String array; every other type is passed through unchanged.
            If value Is Nothing OrElse field.Type <> ContentRepository.FilteringModel.FieldType.ConstrainedTextList Then
                Return New MetadataEntryViewModel(field.FriendlyName, value)
            Else
                Dim displayedValue As String = String.Join(ConstrainedTextListDisplaySeparator, CType(value, String()))
                Return New MetadataEntryViewModel(field.FriendlyName, displayedValue)
            End If
        End Function

        ''' <summary>
        ''' Builds a separate thumbnail model from the current image bytes for each popup, with the
        ''' first flag set and the rest cleared.
        ''' </summary>
        Private Function BuildThumbnailViewModel() As ThumbnailViewModel
            Return New ThumbnailViewModel(
                True,
                ThumbnailViewModel.GetImageBytes(),
                False,
                False,
                False,
                False)
        End Function

        Private Sub OpenDetailsWindow()
            Dim header = _metadata.FirstOrDefault?.Value?.ToString()
            ' Skips the first entry because it is already shown as the header.
            Dim items = _metadata.Skip(1).ToList()
            Dim vm As New ContentItemDetailsPopupViewModel(BuildThumbnailViewModel(), header, items, _contentType)
            Dim cidp As New ContentItemDetailsPopup(vm)
            ' Shows the details popup as a dialog with Nothing passed as owner.
            cidp.SaferShowDialogWithOwner(Nothing)
        End Sub

        Public Overrides Function GetPopupViewModel() As IAttachedPopupViewModel
            ' Same header rule as the details window, but the hover popup receives no metadata
            ' rows.
            Dim header = _metadata.FirstOrDefault?.Value?.ToString()
            Return New ContentItemHoverPopupViewModel(BuildThumbnailViewModel(), header, _contentType)
        End Function

        Public Function PrepareAsync() As Task Implements IPreparable.PrepareAsync
            ' Requests only thumbnail-level picture downloads through the shared generator.
            Return TombstoneGenerator.DownloadPicturesIfNeededAsync(DownloadPicturesType.ForThumbnail)
        End Function

        Public Sub ResetThumbnail()
            ThumbnailViewModel.ResetThumbnail()
        End Sub

        Public Async Function LoadPictureAsync() As Task
            ' Title appears in the log, so it may be empty or Nothing when the first field has no
            ' value.
            Log.Info($"{NameOf(ContentItemViewModel)}: Generating thumbnail for item {Title}...")
            Await ThumbnailViewModel.LoadPictureAsync()
            Log.Info($"{NameOf(ContentItemViewModel)}: Thumbnail ready!")
        End Function
    End Class
End Namespace
