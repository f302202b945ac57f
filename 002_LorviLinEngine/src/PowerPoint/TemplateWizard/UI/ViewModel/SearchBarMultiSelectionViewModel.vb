' Keeps a checkable, searchable list over the base class's items. On the first filter pass, or
' whenever the set is empty, each item is wrapped in a multi-selection item that shares the
' injected selected-item data service. Every filter pass then marks a wrapper visible when its
' item's display name contains every space-separated word of the search text. Visible wrappers are
' exposed as FilteredListItems and checked ones as SelectedItems. Each wrapper's CheckedChanged
' raises a SelectedItems change, so listeners see check toggles as well as rebuilds.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.Tools.UI
Imports LorviLin.Engine.PowerPoint.TemplateWizard.ContentProviders
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.PowerPoint.TemplateWizard.UI.ViewModel.SelectedItemDataService

Namespace PowerPoint.TemplateWizard.UI.ViewModel
Public Class SearchBarMultiSelectionViewModel
    Inherits SearchBarViewModelBase(Of IWizardListItem)

    Private ReadOnly _selectedItemDataService As ISelectedItemDataService

    ''' <summary>
    ''' The wrappers stay Nothing until the first FilterItems call, so both exposed queries return
    ''' Nothing until then.
    ''' </summary>
    Private Property ListItems As HashSet(Of IMultiSelectionWizardListItem)


    Public ReadOnly Property FilteredListItems As IEnumerable(Of IMultiSelectionWizardListItem)
        Get
            Return ListItems?.Where(Function(item) item.IsVisible)
        End Get
    End Property

    Public ReadOnly Property SelectedItems As IEnumerable(Of IMultiSelectionWizardListItem)
        Get
            Return ListItems?.Where(Function(item) item.IsChecked)
        End Get
    End Property

    Public Sub New(items As IEnumerable(Of IWizardListItem), selectedItemDataService As ISelectedItemDataService)
        MyBase.New(items)
        _selectedItemDataService = selectedItemDataService
    End Sub

    Protected Overrides Sub FilterItems()
        ' Wrappers are built lazily here rather than in the constructor. An empty set is rebuilt
        ' on every pass, so an item source that was empty at first still gets wrappers later.
        If ListItems Is Nothing OrElse Not ListItems.Any() Then
            ListItems = CreateListItems(AllItems)
            NotifyPropertiesChanged(NameOf(ListItems), NameOf(SelectedItems))
        End If

        Dim filteredItemsList = GetFilteredItems()

        For Each item In ListItems
            ' The wrappers keep their checked state across searches, so an item hidden by the
            ' current search text stays in SelectedItems.
            item.IsVisible = filteredItemsList.Contains(item.Item)
        Next

        ' The list is hidden when no item matches. Visibility is decided by the match set, not by
        ' the wrapper set.
        IsListVisible = filteredItemsList.Any()
        NotifyPropertiesChanged(NameOf(IsListVisible), NameOf(FilteredListItems))
    End Sub

    Private Function CreateListItems(
        wizardListItems As IEnumerable(Of IWizardListItem)
    ) As HashSet(Of IMultiSelectionWizardListItem)
        Dim multiSelectionWizardListItems = wizardListItems.Select(
            Function(item) New MultiSelectionWizardListItem(item, _selectedItemDataService)
        ).ToList()
        For Each multiSelectionWizardListItem In multiSelectionWizardListItems
            ' The lambda keeps each wrapper subscribed for the life of this view model; a rebuild
            ' adds handlers to the new wrappers only.
            AddHandler multiSelectionWizardListItem.CheckedChanged,
                Sub() NotifyPropertyChanged(NameOf(SelectedItems))
        Next
        Return New HashSet(Of IMultiSelectionWizardListItem)(multiSelectionWizardListItems)
    End Function

    Private Function GetFilteredItems() As HashSet(Of IWizardListItem)
        ' With empty text, every item matches, so all wrappers become visible.
        If String.IsNullOrEmpty(SearchText) Then
            Return AllItems.ToHashSet()
        Else
            ' Every word must appear, in any order, after normalizing both sides. For example,
            ' "foo bar" matches "Bar Foo X" but not "Foo X".
            Return (From item As IWizardListItem In AllItems
                Where SearchText.Split({" "c}).All(
                    Function(word) item.DisplayName.GetNormalizedString().Contains(word.GetNormalizedString()))
                ).ToHashSet()
        End If
    End Function

End Class
End Namespace
