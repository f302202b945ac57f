Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace LibraryV2.UI.Pane.ViewModels

    Public MustInherit Class DeckItemViewModel
        Inherits ItemViewModel

        Private ReadOnly _cachedItem As ICache(Of IStoredItemDeck(Of IStoredItem))

        Public ReadOnly Property PreviousThumbnail As ICommand
        Public ReadOnly Property NextThumbnail As ICommand

        ''' <summary>
        ''' Get/set the number of <see cref="IStoredItem">sub item</see> contained
        ''' by the deck managed by this <see cref="DeckItemViewModel"/> instance.
        ''' </summary>
        Public Property SubItemsCount As Integer

        Public ReadOnly Property HasSeveralSubItems As Boolean

        Private _currentSubItemIndex As Integer
        ''' <inheritdoc cref="_currentSubItemIndex"/>
        ''' <remarks>
        ''' You should notify the <see cref="CurrentSubItemChanged">event</see> instead of raising <see cref="ItemViewModel.PropertyChanged">property changed</see>.
        ''' </remarks>
        Public Property CurrentSubItemIndex As Integer
            Get
                Return _currentSubItemIndex
            End Get
            Set(value As Integer)
                ' There is no range check. ShowPreviousThumbnail and ShowNextThumbnail keep the
                ' index within 0 to SubItemsCount - 1, but a direct set does not. Both
                ' notifications fire even when the value does not change.
                _currentSubItemIndex = value

                NotifyPropertyChanged(NameOf(CurrentSubItemIndex))
                ' A direct set does not call NotifyThumbnailsChanged, so only the navigation
                ' methods refresh the seven thumbnail slots.
                RaiseEvent CurrentSubItemChanged()
            End Set
        End Property

        ''' <summary>
        ''' This event is raised when the current thumbnailed sub item changed,
        ''' either when using the navigation buttons (<see cref="ShowNextThumbnail"/> and
        ''' <see cref="ShowPreviousThumbnail"/> or its set when setting the property <see cref="CurrentSubItemIndex"/>."/>
        ''' </summary>
        Public Event CurrentSubItemChanged()

        Public Overridable ReadOnly Property IsDeckLinkedWithoutBrokenLinks As Boolean = False
        Public Overridable ReadOnly Property IsDeckLinkBroken As Boolean = False

        ''' <summary>
        ''' These seven slots form a window around the current index. At index 0 of 5, the three
        ''' minus slots are undefined and the plus slots show 1 to 3.
        ''' </summary>
        Public ReadOnly Property SubItemMinus3 As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex - 3)
            End Get
        End Property

        Public ReadOnly Property SubItemMinus2 As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex - 2)
            End Get
        End Property

        Public ReadOnly Property SubItemMinus1 As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex - 1)
            End Get
        End Property

        Public Overrides ReadOnly Property Thumbnail As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex)
            End Get
        End Property

        Public ReadOnly Property SubItemPlus1 As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex + 1)
            End Get
        End Property

        Public ReadOnly Property SubItemPlus2 As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex + 2)
            End Get
        End Property

        Public ReadOnly Property SubItemPlus3 As ThumbnailViewModel
            Get
                Return GetThumbnailViewModel(CurrentSubItemIndex + 3)
            End Get
        End Property

        ''' <summary>
        ''' Lazy returning all thumbnails of each <see cref="IStoredItem">sub item</see> contained
        ''' by the deck managed by this <see cref="DeckItemViewModel"/> instance. 
        ''' </summary>
        Private ReadOnly Property AllSubItemThumbnailViewModels As IEnumerable(Of ThumbnailViewModel)
            Get
                Return _lazyAllSubItemThumbnailViewModels.Value
            End Get
        End Property
        Private ReadOnly _lazyAllSubItemThumbnailViewModels As Lazy(Of IEnumerable(Of ThumbnailViewModel))

        Public ReadOnly Property SelectedSubItemIndexes As IEnumerable(Of Integer)
            Get
                ' A position is kept only when that thumbnail is selected. For example, flags
                ' [False, True, True] give {1, 2}. The query is deferred, so each enumeration
                ' reads the current flags.
                Return AllSubItemThumbnailViewModels _
                    .Select(Function(subItemThumbnail, index) If(subItemThumbnail.IsSelected, index, -1)) _
                    .Where(Function(index) index >= 0)
            End Get
        End Property

        Sub New(item As ICache(Of IStoredItemDeck(Of IStoredItem)), attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer)
            MyBase.New(item, attachedPopupWindowDisplayer)
            Me._cachedItem = item

            Me.SubItemsCount = Me._cachedItem.StoredItem.SubItems.Count()
            ' This is computed only once. Changing SubItemsCount later does not update it.
            Me._HasSeveralSubItems = SubItemsCount > 1

            _PreviousThumbnail = New ActionCommand(AddressOf ShowPreviousThumbnail, True, "Library Pane deck item show previous thumbnail")
            _NextThumbnail = New ActionCommand(AddressOf ShowNextThumbnail, True, "Library Pane deck item show next thumbnail")

            ' The thumbnails are built on first read, not here. They take SubItemsCount as it
            ' stands at that moment, so the count must be set before this runs.
            _lazyAllSubItemThumbnailViewModels = New Lazy(Of IEnumerable(Of ThumbnailViewModel))(AddressOf GetAllThumbnailViewModels)
        End Sub

        Private Function GetAllThumbnailViewModels() As IEnumerable(Of ThumbnailViewModel)
            ' ToList builds the list once, so every later read reuses the same instances. The
            ' selection handlers attached below stay on exactly the thumbnails that are reported,
            ' and none is attached twice.
            Dim result = Me._cachedItem.StoredItem.SubItems _
                .Select(Function(subItem, index) GetThumbnailViewModelOrNothing(index, subItem.Thumbnail)) _
                .ToList()

            result.ForEach(Sub(thumbnailVM) AddHandler thumbnailVM.PropertyChanged, AddressOf OnSubItemSelectionChanged)
            Return result
        End Function

        Private Sub OnSubItemSelectionChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim thumbnailVM = TryCast(sender, ThumbnailViewModel)
            ' Other property changes on a thumbnail do not alter the selection, so they are
            ' ignored.
            If thumbnailVM Is Nothing OrElse e.PropertyName <> NameOf(ThumbnailViewModel.IsSelected) Then
                Return
            End If

            NotifyPropertyChanged(NameOf(SelectedSubItemIndexes))
        End Sub

        ''' <inheritdoc cref="GetThumbnailViewModelOrNothing"/>
        ''' <remarks>
        ''' In case the given <paramref name="index"/> is valid.<br/>
        ''' If the index is invalid, this method returns an <i>undefined</i> instance of <see cref="ThumbnailViewModel"/>.
        ''' </remarks>
        Private Function GetThumbnailViewModel(index As Integer) As ThumbnailViewModel
            If IndexIsValid(index) Then
                Return AllSubItemThumbnailViewModels(index)
            End If

            ' An out-of-range index yields a new undefined thumbnail on every call. Nothing
            ' listens to it, so it never affects SelectedSubItemIndexes.
            Return New ThumbnailViewModel(False)
        End Function

        ''' <summary>
        ''' Gets the thumbnail view model at the given index <paramref name="index"/>
        ''' if the given index <paramref name="index"/> is <i>valid</i>, otherwise a <i>non-defined</i>
        ''' <see cref="ThumbnailViewModel"/> is returned.
        ''' </summary>
        ''' <param name="index">Must be a <i>valid index</i></param>
        Protected Overridable Function GetThumbnailViewModelOrNothing(index As Integer, data As Byte()) As ThumbnailViewModel
            ' Indexes here come from enumerating the sub items. Whether a thumbnail counts as
            ' defined still depends on SubItemsCount, not on how many sub items there actually
            ' are.
            Return New ThumbnailViewModel(Me.IndexIsValid(index), data, False, False, False, False)
        End Function

        ''' <remarks>
        ''' <see langword="True"/> if both of these conditions are respected.
        ''' <list type="number">
        ''' <item><paramref name="index"/> must be greater or equal to <code>0</code>.</item>
        ''' <item><paramref name="index"/> parameter must be a valid sub item index.</item>
        ''' </list>
        ''' <see langword="False"/> otherwise.
        ''' </remarks>
        Protected Function IndexIsValid(index As Integer) As Boolean
            Return (index >= 0 AndAlso index < Me.SubItemsCount)
        End Function

        Private Sub ShowPreviousThumbnail()
            ' IsDefined acts as the bound check. On the first slide this does nothing.
            If SubItemMinus1.IsDefined Then
                CurrentSubItemIndex -= 1
                Me.NotifyThumbnailsChanged()
            End If
        End Sub

        Private Sub ShowNextThumbnail()
            ' On the last slide the next thumbnail is undefined, so the index stays put.
            If SubItemPlus1.IsDefined Then
                CurrentSubItemIndex += 1
                Me.NotifyThumbnailsChanged()
            End If
        End Sub

        Protected Overridable Sub NotifyThumbnailsChanged()
            NotifyPropertiesChanged(
                 NameOf(Me.SubItemMinus3),
                 NameOf(Me.SubItemMinus2),
                 NameOf(Me.SubItemMinus1),
                 NameOf(Me.Thumbnail),
                 NameOf(Me.SubItemPlus1),
                 NameOf(Me.SubItemPlus2),
                 NameOf(Me.SubItemPlus3))
        End Sub
    End Class

End Namespace
