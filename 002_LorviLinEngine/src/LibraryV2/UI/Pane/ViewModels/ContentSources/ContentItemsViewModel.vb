Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.ContentSources

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    ''' <summary>
    ''' The items a content source tab shows, their thumbnails and their selection. Without a
    ''' thumbnail generator, each item prepares and loads its own thumbnail.
    ''' </summary>
    Public Class ContentItemsViewModel
        Inherits NotifyPropertyChangedBase
        Implements ISelectedItemsCount

        Private _itemsViewModels As New ObservableCollection(Of ContentItemViewModel)
        Private _includeNextPagesInSelection As Boolean

        Public Sub New(generateSingleThumbnailAsync As Func(Of ContentItemViewModel, Task))
            ThumbnailGenerationQueue = New ThumbnailGenerationQueue(Of ContentItemViewModel)(If(generateSingleThumbnailAsync, AddressOf GenerateThumbnailAsync))
        End Sub

        Protected ReadOnly Property ThumbnailGenerationQueue As ThumbnailGenerationQueue(Of ContentItemViewModel)

        Public Property ItemsViewModels As ObservableCollection(Of ContentItemViewModel)
            Get
                Return _itemsViewModels
            End Get
            Set(value As ObservableCollection(Of ContentItemViewModel))
                _itemsViewModels = value
                NotifyPropertiesChanged(NameOf(ItemsViewModels), NameOf(HasItems), NameOf(SelectedItemsCount))
            End Set
        End Property

        ''' <summary>
        ''' The number of items the current search finds, shown or not.
        ''' </summary>
        Public Property TotalItemsCount As Long

        ''' <summary>
        ''' When set, the items of the pages not loaded yet count as selected too.
        ''' </summary>
        Public Property IncludeNextPagesInSelection As Boolean
            Get
                Return _includeNextPagesInSelection
            End Get
            Set(value As Boolean)
                _includeNextPagesInSelection = value
                NotifyPropertiesChanged(NameOf(IncludeNextPagesInSelection), NameOf(SelectedItemsCount))
            End Set
        End Property

        Public Overridable ReadOnly Property SelectedItemsCount As Long
            Get
                If IncludeNextPagesInSelection Then
                    Return TotalItemsCount
                End If
                Return ItemsViewModels.LongCount(Function(i) i.IsSelected)
            End Get
        End Property

        Public Overridable ReadOnly Property HasItems As Boolean
            Get
                Return ItemsViewModels IsNot Nothing AndAlso ItemsViewModels.Any()
            End Get
        End Property

        ''' <summary>
        ''' Whether the items are inserted as new slides rather than as shapes.
        ''' </summary>
        Protected Overridable ReadOnly Property CreateSlides As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Sub SetContentItems(newContentItemViewModels As ObservableCollection(Of ContentItemViewModel), Optional hasTextSearch As Boolean = False)
            IncludeNextPagesInSelection = False
            ItemsViewModels = newContentItemViewModels
            ThumbnailGenerationQueue.CancelAndRestartAsync(ItemsViewModels).FireAndForget()
        End Sub

        ''' <summary>
        ''' Appends the next page of results.
        ''' </summary>
        Public Sub AddPage(newContentItemViewModels As IList(Of ContentItemViewModel))
            AddContentItems(newContentItemViewModels)
            NotifyPropertiesChanged(NameOf(HasItems), NameOf(SelectedItemsCount))
        End Sub

        Protected Overridable Sub AddContentItems(newContentItemViewModels As IList(Of ContentItemViewModel))
            ThumbnailGenerationQueue.AddItems(newContentItemViewModels)
            newContentItemViewModels.ForEach(AddressOf ItemsViewModels.Add)
        End Sub

        ''' <summary>
        ''' getItems(first, last) loads the items of the pages not shown yet.
        ''' </summary>
        Public Overridable Async Function GetSelectedItems(getItems As Func(Of Integer, Integer, Task(Of ObservableCollection(Of ContentItemViewModel)))) As Task(Of List(Of ContentItemViewModel))
            Dim selectedContents = ItemsViewModels.Where(Function(i) i.IsSelected).ToList()

            If IncludeNextPagesInSelection AndAlso SelectedItemsCount > ItemsViewModels.Count Then
                Dim otherItems = Await getItems(ItemsViewModels.Count, CInt(SelectedItemsCount))
                selectedContents.AddRange(otherItems)
            End If

            Return selectedContents
        End Function

        Public Sub RefreshSelectedItemsCount(itemUnselected As Boolean) Implements ISelectedItemsCount.RefreshSelectedItemsCount
            ' Unselecting one item ends the selection of the pages not loaded yet.
            If itemUnselected AndAlso IncludeNextPagesInSelection Then
                IncludeNextPagesInSelection = False
            End If
            NotifyPropertyChanged(NameOf(SelectedItemsCount))
        End Sub

        Public Sub UnselectNextPages() Implements ISelectedItemsCount.UnselectNextPages
            IncludeNextPagesInSelection = False
        End Sub

        Private Shared Async Function GenerateThumbnailAsync(item As ContentItemViewModel) As Task
            Await item.PrepareAsync()
            Await item.LoadPictureAsync()
        End Function
    End Class
End Namespace
