' Keeps a selection of content items that outlives each new result set, storing chosen items in a
' private list matched by Id.Id rather than by reference. SetContentItems replaces the shown items
' and AddContentItems appends a page; both re-mark items whose id is already stored and hook each
' item's SelectionChanged to SelectItem. SelectItem then adds or removes the item in the stored
' list. GetSelectedItems builds the final selection from that list, and SelectedItemsCount reports
' its size.
Imports System.Collections.ObjectModel
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports System.Windows.Input
Imports LorviLin.Common.Extensions


Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
    Public Class BrandfetchContentItemsViewModel
        Inherits ContentItemsViewModel

        Private ReadOnly _logoRequester As LogoRequester
        ''' <summary>
        ''' The command calls the requester given to the constructor; it has no other effect on this
        ''' view model.
        ''' </summary>
        Public ReadOnly Property RequestLogoCommand As ICommand = New ActionCommand(Sub() _logoRequester.RequestLogo(), True, "Request logo")


        Private _storedItemsViewModels As List(Of ContentItemViewModel)


        Public Sub New(logoRequester As LogoRequester)
            MyBase.New(Nothing)

            _logoRequester = logoRequester

            StoredItemsViewModels = New List(Of ContentItemViewModel)
        End Sub

#Region "Search"


#End Region

#Region "Pagination"

#End Region

#Region "Selection"


#End Region

        ''' <summary>
        ''' Items re-marked here have their handler attached afterwards, so marking them does not
        ''' pass through SelectItem.
        ''' </summary>
        Public Overrides Sub SetContentItems(newContentItemViewModels As ObservableCollection(Of ContentItemViewModel), Optional hasTextSearch As Boolean = False)
            ItemsViewModels = newContentItemViewModels
            ItemsViewModels.ForEach(
                Sub(i)
                    If StoredItemsViewModels.Any(Function(si) si.Id.Id = i.Id.Id) Then
                        i.IsSelected = True
                    End If

                    AddHandler i.SelectionChanged, AddressOf SelectItem
                End Sub
            )

            ' With no text search and an empty result, the stored selection is shown in place of
            ' the empty list. An empty result from a text search stays empty.
            If Not hasTextSearch AndAlso Not ItemsViewModels.Any() Then
                ItemsViewModels = StoredItemsViewModels.ToObservableCollection()
            End If

            ' HasActiveTextSearch is an auto property, so its change is raised by hand here.
            HasActiveTextSearch = hasTextSearch
            NotifyPropertyChanged("HasActiveTextSearch")
            ' The thumbnail queue restarts for whatever list ends up shown, including the stored
            ' fallback.
            ThumbnailGenerationQueue.CancelAndRestartAsync(ItemsViewModels).FireAndForget()
        End Sub

#Region "CustomSelection"
        Private Sub SelectItem(item As ContentItemViewModel, isSelected As Boolean)
            If isSelected Then
                AddToStoredItems(item)
            Else
                RemoveFromStoredItems(item)
            End If
        End Sub

        Private Sub AddToStoredItems(item As ContentItemViewModel)
            ' Matching by Id.Id keeps one entry per id, even when a new result set brings new view
            ' model instances for items already stored.
            If StoredItemsViewModels.Any(Function(i) item.Id.Id = i.Id.Id) Then
                Return
            End If

            StoredItemsViewModels.Add(item)
            NotifyPropertyChanged("StoredItemsViewModels")
        End Sub

        Private Sub RemoveFromStoredItems(item As ContentItemViewModel)
            ' RemoveAll drops every entry with the same id, not just this instance.
            StoredItemsViewModels.RemoveAll(Function(i) i.Id.Id = item.Id.Id)
            NotifyPropertyChanged("StoredItemsViewModels")
        End Sub

        Public Overrides Async Function GetSelectedItems(getItems As Func(Of Integer, Integer, Task(Of ObservableCollection(Of ContentItemViewModel)))) As Task(Of List(Of ContentItemViewModel))
            Dim selectedContents As List(Of ContentItemViewModel) = StoredItemsViewModels.ToList()

            ' Example: 5 stored, 3 shown, next pages included: getItems(3, 5) runs and its results
            ' are appended after the 5 stored items.
            If IncludeNextPagesInSelection AndAlso SelectedItemsCount > ItemsViewModels.Count Then
                Dim otherItems As ObservableCollection(Of ContentItemViewModel) = Await getItems(ItemsViewModels.Count, CInt(SelectedItemsCount))

                selectedContents.AddRange(otherItems)
            End If

            Return selectedContents
        End Function
#End Region

        Protected Overrides Sub AddContentItems(newContentItemViewModels As IList(Of ContentItemViewModel))
            ThumbnailGenerationQueue.AddItems(newContentItemViewModels)

            ' The handler is attached before IsSelected is set. If setting it raises
            ' SelectionChanged, AddToStoredItems sees the id already stored and adds nothing.
            newContentItemViewModels.ForEach(
                Sub(i)
                    AddHandler i.SelectionChanged, AddressOf SelectItem

                    If StoredItemsViewModels.Any(Function(si) si.Id.Id = i.Id.Id) Then
                        i.IsSelected = True
                    End If

                    ItemsViewModels.Add(i)
                End Sub
            )
        End Sub

        Protected Overrides ReadOnly Property CreateSlides As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property SelectedItemsCount As Long
            Get
                Return StoredItemsViewModels.Count
            End Get
        End Property

        Private Property StoredItemsViewModels As List(Of ContentItemViewModel)
            Set(value As List(Of ContentItemViewModel))
                _storedItemsViewModels = value
                NotifyPropertyChanged("StoredItemsViewModels")
            End Set
            Get
                Return _storedItemsViewModels
            End Get
        End Property

        Public Overrides ReadOnly Property HasItems As Boolean
            Get
                Return ItemsViewModels.Any()
            End Get
        End Property

        Public Property HasActiveTextSearch As Boolean
    End Class
End Namespace
