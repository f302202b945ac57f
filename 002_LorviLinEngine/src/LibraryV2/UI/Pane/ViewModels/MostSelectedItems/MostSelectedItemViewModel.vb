' Shows the most-inserted stored items as bindable entries. Refresh asks the insertions counter
' for the most-inserted ids, passing 5, and rebuilds Items from scratch. Each id is resolved in
' two steps through the local cache: first the cached storage unit that holds it, then the stored
' item inside that unit. An id that fails either step is dropped. Each surviving pair becomes a
' MostSelectedItemViewModel, which copies its display values once at construction.
Imports System.Collections.ObjectModel
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools
Imports LorviLin.Common.Helpers

Namespace LibraryV2.UI.Pane.ViewModels.MostSelectedItems
    Public Class MostSelectedItemsViewModel : Inherits NotifyPropertyChangedBase
        Public ReadOnly Property Items As ObservableCollection(Of MostSelectedItemViewModel) =
                New ObservableCollection(Of MostSelectedItemViewModel)()

        Private _isSearchBarPopupVisible As Boolean

        ''' <summary>
        ''' The setter raises the change notification on every assignment, even when the value is
        ''' unchanged.
        ''' </summary>
        Public Property IsSearchBarPopupVisible As Boolean
            Get
                Return _isSearchBarPopupVisible
            End Get
            Set
                _isSearchBarPopupVisible = Value
                NotifyPropertyChanged("IsSearchBarPopupVisible")
            End Set
        End Property

        Public Sub Refresh()
            Dim mostSelectedItems =
                    NinjectHelpers.NinjectKernel.Get(Of IInsertionsCounter)().GetMostInserted(5)

            ' Items is cleared before any id is resolved, so if no id resolves, the list ends up
            ' empty rather than keeping old entries.
            Items.Clear()

            For Each mostSelectedItemId As String In mostSelectedItems
                Dim mostSelectedItemViewModel = CreateMostSelectedItemViewModel(mostSelectedItemId)

                ' A Nothing result means the unit or item is no longer in the local cache, so
                ' Items can end up holding fewer than five entries.
                If mostSelectedItemViewModel IsNot Nothing Then
                    Items.Add(mostSelectedItemViewModel)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when no cached unit contains the id, or when the unit has no stored item
        ''' with that id.
        ''' </summary>
        Private Shared Function CreateMostSelectedItemViewModel(itemId As String) As MostSelectedItemViewModel
            Dim cachedStorageUnit As ICachedStorageUnit =
                        NinjectHelpers.NinjectKernel.Get(Of ILocalCache)().GetCachedStorageUnitContainingStoredItem(
                            itemId)

            If cachedStorageUnit Is Nothing Then
                Return Nothing
            End If

            Dim storedItem As IStoredItem = cachedStorageUnit.GetStoredItem(itemId)

            If storedItem Is Nothing Then
                Return Nothing
            End If

            Return New MostSelectedItemViewModel(cachedStorageUnit, storedItem)
        End Function
    End Class

    Public Class MostSelectedItemViewModel
        Public Sub New(cachedStorageUnit As ICachedStorageUnit, storedItem As IStoredItem)
            ' Values are copied here once, so later changes to the unit's name or the item's name
            ' are not reflected in this object.
            _DistantPath = cachedStorageUnit.DistantPath

            _SubitemId = storedItem.Id
            ' Wraps the unit name in parentheses, e.g. a unit named "Logos" gives "(Logos)".
            _ItemName = "(" & cachedStorageUnit.NameWithoutExtension & ")"
            _SubItemName = storedItem.Name

            _CachedStorageUnit = cachedStorageUnit
        End Sub

        Public ReadOnly Property DistantPath As StructuredPath

        '' ReSharper disable once MemberCanBePrivate.Global
        Public ReadOnly Property SubitemId As String

        Public ReadOnly Property ItemName As String

        Public ReadOnly Property SubItemName As String

        Public ReadOnly Property CachedStorageUnit As ICachedStorageUnit
    End Class
End Namespace
