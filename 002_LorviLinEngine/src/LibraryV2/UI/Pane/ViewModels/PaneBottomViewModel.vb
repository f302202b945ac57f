Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Popup

Namespace LibraryV2.UI.Pane.ViewModels
    ''' <summary>
    ''' The lower part of the pane: the items found, which can be selected, inserted together, and
    ''' shown in the tree.
    ''' </summary>
    Public Class PaneBottomViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _itemViewSizeProvider As ItemViewSizeProvider
        Private ReadOnly _itemsInserterProvider As ItemsInserterProvider
        Private _displayedItems As ObservableCollection(Of ItemViewModel)
        Private _displayResultPane As Boolean

        ''' <summary>
        ''' The argument is the distant path of the storage unit to select in the tree.
        ''' </summary>
        Public Event UpdateRequestedTreeSelectedItem(distantPath As String)

        Public Sub New(attachedPopupWindowDisplayer As AttachedPopupWindowDisplayer, itemViewSizeProvider As ItemViewSizeProvider, itemsInserterProvider As ItemsInserterProvider)
            Me.AttachedPopupWindowDisplayer = attachedPopupWindowDisplayer
            _itemViewSizeProvider = itemViewSizeProvider
            _itemsInserterProvider = itemsInserterProvider
        End Sub

        Public ReadOnly Property AttachedPopupWindowDisplayer As AttachedPopupWindowDisplayer

        ''' <summary>
        ''' The id of an item to select as soon as the displayed items hold it.
        ''' </summary>
        Public Property ItemToBeSelectedId As String

        Public Property DisplayedItems As ObservableCollection(Of ItemViewModel)
            Get
                Return _displayedItems
            End Get
            Set(value As ObservableCollection(Of ItemViewModel))
                _displayedItems = value
                NotifyPropertyChanged(NameOf(DisplayedItems))
                If ItemToBeSelectedId IsNot Nothing AndAlso SelectItem(ItemToBeSelectedId) Then ItemToBeSelectedId = Nothing
            End Set
        End Property

        Public Property DisplayResultPane As Boolean
            Get
                Return _displayResultPane
            End Get
            Set(value As Boolean)
                _displayResultPane = value
                NotifyPropertyChanged(NameOf(DisplayResultPane))
            End Set
        End Property

        Public Property ViewSize As Integer
            Get
                Return _itemViewSizeProvider.ViewSize
            End Get
            Set(value As Integer)
                _itemViewSizeProvider.ViewSize = value
                NotifyPropertyChanged(NameOf(ViewSize))
            End Set
        End Property

        Public ReadOnly Property SelectedItems As IEnumerable(Of ItemViewModel)
            Get
                Return If(DisplayedItems, New ObservableCollection(Of ItemViewModel)).Where(Function(item) item.IsSelected)
            End Get
        End Property

        ''' <summary>
        ''' Selects the item of this id alone; False when no displayed item has it.
        ''' </summary>
        Public Function SelectItem(storedItemId As String) As Boolean
            If DisplayedItems Is Nothing Then Return False
            Dim found = False
            For Each item In DisplayedItems
                item.IsSelected = item.CachedItem.StoredItem.Id = storedItemId
                found = found OrElse item.IsSelected
            Next
            Return found
        End Function

        Public Sub AddToDisplayedItems(index As Integer, item As ItemViewModel)
            DisplayedItems.Insert(index, item)
        End Sub

        Public Sub RemoveFromDisplayedItems(item As ItemViewModel)
            If item IsNot Nothing Then DisplayedItems.Remove(item)
        End Sub

        ''' <summary>
        ''' Inserts the selected items together, in their displayed order.
        ''' </summary>
        Public ReadOnly Property InsertSelectedItemsCommand As ICommand = New ActionCommand(
            Sub() _itemsInserterProvider.GetItemInserter(SelectedItems.Select(Function(item) item.CachedItem).ToList).Insert(), True, "Library Pane insert selected items")

        ''' <summary>
        ''' The command parameter is the item whose storage unit is shown in the tree.
        ''' </summary>
        Public ReadOnly Property ShowInTreeCommand As ICommand = New ActionCommand(
            Sub(item) RaiseEvent UpdateRequestedTreeSelectedItem(DirectCast(item, ItemViewModel).CachedItem.CachedStorageUnit.DistantPath.PathAsString), True, "Library Pane show item in tree")
    End Class
End Namespace
