' View model for one tombstone search result in the pane. It exposes the tombstone's id and
' metadata, plus a detail list limited to fields named by the applied filters for the item's
' database, and it builds a thumbnail lazily. Reading Thumbnail drives picture loading: existing
' preview bytes are decoded directly, otherwise a single background download runs through the
' generator and then raises Thumbnail so the getter runs again. Selection changes make the pane's
' sort view model recount. Delete and update go through the toolbox and engine, report the outcome
' in the pane message area, and then remove or refresh this result.
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports LorviLin.Common
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerPoint.Tombstone.DynamicTombstones
Imports LorviLin.Common.Helpers
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.ContentRepository.Tombstone.TombstoneModel
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
    Public Class TombstoneViewModel
        Inherits NotifyPropertyChangedBase

        ''' <summary>
        ''' Raw preview bytes, taken from ShapePreview; when that is Nothing they are filled by the
        ''' generator on the first load.
        ''' </summary>
        Private _imageBytes As Byte()
        Private _picture As BitmapImage
        ''' <summary>
        ''' Guards against starting PreparePictureAsync twice; only the constructor sets it back to
        ''' False.
        ''' </summary>
        Private _preparingPicture As Boolean

        Private _tombstoneModel As PreviewTombstone

        Public ReadOnly PaneViewModel As PaneViewModel
        ''' <summary>
        ''' Maps the database-specific column name of each applicable filter to its friendly name;
        ''' built once in the constructor, so a later Initialize reuses it.
        ''' </summary>
        Private ReadOnly _filterKeyToFriendlyName As Dictionary(Of String, String)

        Public ReadOnly Property Id As ITombstoneID
            Get
                Return _tombstoneModel.Id
            End Get
        End Property

        Public ReadOnly Property MetaData As Dictionary(Of String, Object)
            Get
                Return _tombstoneModel.Metadata
            End Get
        End Property

        Private _isSelected As Boolean

        Private ReadOnly _tombstoneGenerator As ITombstoneGenerator

        ''' <summary>
        ''' True when any filter applying to this item's database is dynamic; fixed at construction.
        ''' </summary>
        Public ReadOnly HasDynamicField As Boolean

        Public Property PictureReady As Boolean
        Public Property FailedToLoadPicture As Boolean

        Public ReadOnly Property Thumbnail As BitmapImage
            Get
                ' After a failed attempt the getter stops retrying and returns Nothing; it also
                ' returns Nothing while a download is still pending.
                If _picture Is Nothing AndAlso Not FailedToLoadPicture Then
                    LoadPictureIfReady()
                End If
                Return _picture
            End Get
        End Property

        Public Property ImageWidth As Integer
        Public Property ImageHeight As Integer

        Public ReadOnly Property EditButtonTooltip As String = Common.Language.Messages.Instance.Common.Edit

        Public ReadOnly Property DeleteButtonTooltip As String = Common.Language.Messages.Instance.Common.Delete

        Public ReadOnly Property SelectionButtonTooltip As String =
                Common.Language.Messages.PowerPoint.Tombstone.InsertInPres.SelectionTooltip

        Public Shared ReadOnly Property AdminVisibility As Boolean
            Get
                Return OptionSystem.IsAdminOrIntegrator
            End Get
        End Property

        Public Property TombstoneDetails As List(Of TombstoneDetailViewModel)

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set
                If _isSelected <> value Then
                    _isSelected = value
                    NotifyPropertyChanged("IsSelected")
                    ' Runs only on a real change, so the selection count is recomputed once per
                    ' toggle.
                    PaneViewModel.ResultsViewModel.SortVM.UpdateCount()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Sets only the backing field, with no PropertyChanged and no count update.
        ''' </summary>
        Public Sub SetSelectionWithoutNotifying(selected As Boolean)
            _isSelected = selected
        End Sub

        Public ReadOnly Property InsertTombstoneCommand As ICommand
            Get
                Return New ActionCommand(Sub()
                                             ' A result whose picture could not be produced cannot
                                             ' be inserted; the command does nothing.
                                             If FailedToLoadPicture Then Return

                                             ' Wraps the single id in a one-item list for the
                                             ' pane's batch insertion, which receives the
                                             ' main-thread dispatcher.
                                             PaneViewModel.FireTombstonesInsertion(_tombstoneModel.Id.Yield.ToList(), Engine.Instance.MainThreadDispatcher)
                                         End Sub, True, "Tombstones insert")
            End Get
        End Property

        Friend Sub New(tombstone As PreviewTombstone, tombstonePaneViewModel As PaneViewModel,
                       filters As List(Of IFilter), tombstoneGenerator As ITombstoneGenerator)
            PaneViewModel = tombstonePaneViewModel
            _tombstoneGenerator = tombstoneGenerator
            ' Metadata must contain a "Database" entry, because the indexer throws on a missing
            ' key.
            Dim dbName As String = CStr(tombstone.Metadata("Database"))
            ' only include the filters which field come from table for the item database, since we only display fields from this Database
            ' ReSharper disable once ConvertClosureToMethodGroup -> does not work
            Dim appliedFiltersForThisDb = filters.Where(Function(f) f.Field.FieldNames.ContainsKey(dbName)).ToList()

            HasDynamicField = appliedFiltersForThisDb.Any(Function(f) f.IsDynamic)
            ' ToDictionary throws if two applicable filters map to the same column name in this
            ' database.
            _filterKeyToFriendlyName =
                appliedFiltersForThisDb _
                .ToDictionary(Function(f) f.Field.FieldNames(dbName), Function(f) f.Field.FriendlyName)

            ' With a stored preview no download is needed, so the first Thumbnail read decodes it
            ' directly.
            PictureReady = tombstone.ShapePreview IsNot Nothing
            _preparingPicture = False

            Initialize(tombstone)
        End Sub

        Private Sub Initialize(tombstone As PreviewTombstone)
            _tombstoneModel = tombstone
            _imageBytes = tombstone.ShapePreview
            GenerateTombstoneDetails()
        End Sub

        Private Sub GenerateTombstoneDetails()
            ' Keeps only metadata keys matched by a filter; for example, a filter mapping column
            ' "City" to "Location" yields a detail labelled "Location" with that key's value, and
            ' metadata with no matching filter is dropped.
            TombstoneDetails =
                _tombstoneModel.Metadata _
                .Where(Function(kvp) _filterKeyToFriendlyName.ContainsKey(kvp.Key)) _
                .Select(Function(kvp) New TombstoneDetailViewModel(_filterKeyToFriendlyName(kvp.Key), kvp.Value)) _
                .ToList()
        End Sub

        Private Sub LoadPictureIfReady()
            If PictureReady Then
                LoadPicture()
            Else
                ' The first call starts the download and later calls do nothing; once it finishes,
                ' PictureReady is True and the next read goes to LoadPicture.
                If Not _preparingPicture Then
                    _preparingPicture = True
                    PreparePictureAsync().FireAndForget()
                End If
            End If
        End Sub

        Private Sub LoadPicture()
            If _imageBytes Is Nothing Then
                ' An empty array from the generator marks the picture as failed, which also
                ' disables insertion.
                _imageBytes = _tombstoneGenerator.TryGenerateThumbnail()

                If _imageBytes.Count() = 0 Then
                    FailedToLoadPicture = True
                End If
            End If

            If FailedToLoadPicture Then Return

            _picture = ImagesHelper.GetBitmap(_imageBytes)

            ' Convert.ToInt32 rounds the double size to the nearest integer, with ties going to
            ' even, so 120.5 becomes 120.
            ImageWidth = Convert.ToInt32(_picture.Width)
            ImageHeight = Convert.ToInt32(_picture.Height)

            NotifyPropertiesChanged({"ImageWidth", "ImageHeight"})
        End Sub

        Private Async Function PreparePictureAsync() As Task(Of Boolean)
            ' After the download, raising Thumbnail makes the binding read the getter again, and
            ' this time it takes the LoadPicture path.
            Await _tombstoneGenerator.DownloadPicturesIfNeededAsync(DownloadPicturesType.ForThumbnail)
            PictureReady = True
            NotifyPropertiesChanged({"PictureReady", "Thumbnail"})
            Return True
        End Function

        Friend Sub TryToDelete()
            PaneViewModel.HideMessages()

            ' Canceled leaves the result in place with messages hidden; both Success and Failure
            ' remove it from the results.
            Dim deleteResult = TombstoneToolBox.TryDeleteTombstone(_tombstoneModel.Id)
            If deleteResult = OperationResult.Canceled Then Return

            PaneViewModel.ResultsViewModel.RemoveOutdatedResult(Me)

            If deleteResult = OperationResult.Success Then
                PaneViewModel.MessageAreaViewModel.UpdateMessage(Common.Language.Messages.PowerPoint.Tombstone.Delete.SuccessMessage, MessageType.Success)
            ElseIf deleteResult = OperationResult.Failure Then
                PaneViewModel.MessageAreaViewModel.UpdateMessage(Common.Language.Messages.PowerPoint.Tombstone.Delete.FailMessage, MessageType.Failure)
            End If
        End Sub

        Friend Async Function TryToUpdateAsync() As Task
            PaneViewModel.HideMessages()
            ' Only Success and Failure are reported. On success the model is reloaded and the
            ' filters are reapplied so the list reflects the edit.
            Dim updateResult = Engine.PowerPoint.TryUpdateTombstone(_tombstoneModel)

            If updateResult = OperationResult.Success Then
                PaneViewModel.MessageAreaViewModel.UpdateMessage(Common.Language.Messages.PowerPoint.Tombstone.Edition.SuccessMessage, MessageType.Success)
                Await TryToRefreshUpdatedTombstoneAsync()
                PaneViewModel.FiltersViewModel.ApplyFilters()
            ElseIf updateResult = OperationResult.Failure Then
                PaneViewModel.MessageAreaViewModel.UpdateMessage(Common.Language.Messages.PowerPoint.Tombstone.Edition.FailMessage, MessageType.Failure)
            End If
        End Function

        Private Async Function TryToRefreshUpdatedTombstoneAsync() As Task
            Try
                ' Reloads the preview by id; Initialize replaces the model, the bytes and the
                ' details, and the notification lets every binding re-read.
                Dim updatedTombstone As PreviewTombstone = Await TombstoneServiceProvider.Instance.ContentProviderService.GetPreviewFromIDAsync(_tombstoneModel.Id)
                Initialize(updatedTombstone)
                NotifyAllPropertiesChanged()
            Catch e As Exception
                ' If the reload fails, the error is logged, shown to the user, and this result is
                ' dropped as outdated.
                Log.Error($"Error while refreshing tombstone with Id {_tombstoneModel.Id.Id} from database {_tombstoneModel.Id.Database}", e)
                PaneViewModel.MessageAreaViewModel.UpdateMessage(Common.Language.Messages.PowerPoint.Tombstone.UserFriendlyExceptions.ImpossibleToRetrieveTombstone, MessageType.Failure)
                PaneViewModel.ResultsViewModel.RemoveOutdatedResult(Me)
            End Try
        End Function
    End Class
End Namespace
