' Keeps a searchable list of tag check boxes for the library pane and reports when the set of
' checked tags changes. Each TagViewModel raises CheckedChanged only when its IsChecked value
' actually changes. TagFiltersViewModel subscribes to each item it holds and passes that on as a
' SelectedItems change notification plus its own FiltersChanged event. UpdateTags brings the items
' in line with a tag set from the local cache: it keeps existing view models with their checked
' state, unsubscribes dropped ones and refreshes the shown list.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels.Filters
    Public Class TagFiltersViewModel : Inherits SearchBarViewModelBase(Of TagViewModel)

        Public Event FiltersChanged()

        ''' <summary>
        ''' Each tag gets an unchecked view model, watched like the ones UpdateTags adds later.
        ''' </summary>
        Public Sub New(tags As IEnumerable(Of Tag))
            MyBase.New(tags.Select(Function(tag) New TagViewModel(tag)).ToList())
            AddHandlers(AllItems)
        End Sub

        Public Property FilteredListItems As IEnumerable(Of TagViewModel)

        Public ReadOnly Property SelectedItems As IEnumerable(Of TagViewModel)
            Get
                ' This is a lazy query, so it is evaluated again on every read and always reflects
                ' the current IsChecked values.
                Return AllItems.Where(Function(item) item.IsChecked)
            End Get
        End Property

        Protected Overrides Sub FilterItems()
            Dim filteredItems = GetFilteredItems()

            FilteredListItems = filteredItems
            ' The list panel is hidden when no tag matches the search text.
            IsListVisible = filteredItems.Any()

            NotifyPropertiesChanged("IsListVisible", "FilteredListItems")
        End Sub

        Private Function GetFilteredItems() As List(Of TagViewModel)
            Dim items = AllItems

            If (Not String.IsNullOrEmpty(SearchText)) Then
                ' Both sides are normalized before the substring test, so matching follows
                ' GetNormalizedString rather than the raw spelling.
                items = items.Where(Function(item) item.Tag.Name.GetNormalizedString().Contains(SearchText.GetNormalizedString()))
            End If


            ' Sorting on the normalized name keeps the display order the same as the comparison
            ' used in the search.
            Return items.Distinct().
                        OrderBy(Function(item) item.Tag.Name.GetNormalizedString()).ToList()

        End Function

        Public Sub UpdateTags(localCacheTags As HashSet(Of Tag))
            Dim existingTags As List(Of Tag) = AllItems.[Select](Function(vm) vm.Tag).ToList()
            ' Edits are made on a copy, so AllItems still holds the old set until the reassignment
            ' below.
            Dim allItemsList = AllItems.ToList

            AddNewTags(allItemsList, localCacheTags, existingTags)
            ' This runs after AddNewTags but reads the old AllItems, so view models added just now
            ' are never candidates for removal.
            RemoveNonexistentTags(allItemsList, localCacheTags)

            AllItems = allItemsList
            FilterItems()
        End Sub

        Private Sub AddNewTags(newAllItems As List(Of TagViewModel), localCacheTags As HashSet(Of Tag), existingTags As List(Of Tag))
            Dim newTagsList As List(Of TagViewModel) = localCacheTags.Where(Function(t) Not existingTags.Contains(t)).
                Select(Function(tag) New TagViewModel(tag)).ToList()
            AddHandlers(newTagsList)
            newAllItems.AddRange(newTagsList)
        End Sub

        Private Sub RemoveNonexistentTags(newAllItems As List(Of TagViewModel), localCacheTags As HashSet(Of Tag))
            ' Example: with old tags {a, b} and cache tags {b, c}, only a's view model is retired,
            ' and c was already appended.
            Dim retiredTagsList As List(Of TagViewModel) = AllItems.Where(Function(tvm) Not localCacheTags.Contains(tvm.Tag)).ToList()
            RemoveHandlers(retiredTagsList)
            For Each retiredTag In retiredTagsList
                newAllItems.Remove(retiredTag)
            Next
        End Sub


        Private Sub AddHandlers(tagViewModels As IEnumerable(Of TagViewModel))
            For Each vm In tagViewModels
                AddHandler vm.CheckedChanged, AddressOf FilterHasChanged
            Next
        End Sub

        Private Sub RemoveHandlers(tagViewModels As IEnumerable(Of TagViewModel))
            For Each vm In tagViewModels
                ' AddressOf on the same method yields an equal delegate, so this detaches the
                ' handler that AddHandlers attached.
                RemoveHandler vm.CheckedChanged, AddressOf FilterHasChanged
            Next
        End Sub
        Private Sub FilterHasChanged()
            NotifyPropertyChanged("SelectedItems")
            RaiseEvent FiltersChanged()
        End Sub

        Public Sub ResetFilter()
            ' Each uncheck raises FiltersChanged separately, so resetting three checked tags fires
            ' it three times.
            For Each tag In SelectedItems
                tag.IsChecked = False
            Next
        End Sub
    End Class

    Public Class TagViewModel : Inherits NotifyPropertyChangedBase
        Public Event CheckedChanged()

        Public ReadOnly Property Tag As Tag

        Private _isChecked As Boolean

        Public Property IsChecked As Boolean
            Get
                Return _isChecked
            End Get
            Set(value As Boolean)
                ' Returning early on an unchanged value keeps repeated assignments from sending
                ' notifications or stats events.
                If value = _isChecked Then Exit Property
                _isChecked = value
                NotifyPropertyChanged("IsChecked")
                RaiseEvent CheckedChanged()
                If _isChecked Then
                    ' Only checking a tag is tracked. Unchecking it is not.
                    StatsTracker.TrackSingleAction(LorviLinActions.LibFilterUsingTags)
                End If
            End Set
        End Property

        Public Property UncheckTagCommand As ICommand = New ActionCommand(Sub()
                                                                              IsChecked = False
                                                                          End Sub, True, "Uncheck tag")

        Public Sub New(tag As Tag)
            Me.Tag = tag
        End Sub
    End Class
End Namespace
