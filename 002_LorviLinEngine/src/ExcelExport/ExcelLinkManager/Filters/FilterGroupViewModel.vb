' Holds a named group of filter view models for a WPF popup. It exposes a selection count, a
' select-all toggle, an expanded state driven by the search text, and the filters currently
' chosen. Each UpdateFilters call rebuilds the group's list from its source. It carries selection
' over by id from entries that are still valid, reapplies the search text, and re-subscribes to
' each item's PropertyChanged so that selection changes refresh the count and the select-all
' state. GetActiveFilters turns the selected view models into IFilter objects for callers.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Filters.FilterViewModels
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.Filters
    Public Class FilterGroupViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _filterViewModelSource As FilterViewModelSource.IFilterViewModelSource
        Private _searchText As String
        Private Property SearchText() As String
            Get
                Return _searchText
            End Get
            Set(value As String)
                _searchText = value
                ' A nonempty search expands the group only when at least one filter is visible,
                ' and clearing the search collapses it. SetFiltersVisibility assigns this before
                ' UpdateFilters runs, so IsVisible here still reflects the previous list.
                IsExpanded = Not String.IsNullOrEmpty(value) AndAlso IsVisible

                NotifyPropertyChanged("Searchtext")
            End Set
        End Property

        Public Property IsSelectAllChecked() As Boolean
            Get
                ' This is True when every filter is selected, and also when the group is empty,
                ' since 0 equals 0.
                Return NbSelectedFilters = Filters.Count
            End Get
            Set(value As Boolean)
                For Each filterVm As IFilterViewModel In Filters
                    filterVm.IsSelected = value
                Next

                ' Rebuilding copies each new selection, by id, onto the fresh view models that
                ' come from the source.
                UpdateFilters()
                NotifyPropertyChanged("IsSelectAllChecked")
            End Set
        End Property

        Public Sub New(name As String, filterViewModelSource As FilterViewModelSource.IFilterViewModelSource)
            _filterViewModelSource = filterViewModelSource

            Filters = filterViewModelSource.GetFilters().ToObservableCollection()

            Me.Name = name
            ' Children is a live-sorting view over Filters. UpdateFilters clears and refills this
            ' same collection instead of replacing it, so the view stays attached.
            Children = CollectionViewHelper.GetDefaultLiveSortingCollectionViewFrom(Filters)
        End Sub

        Public Property ClearAllCommand As ICommand = New ActionCommand(AddressOf ClearAll, True, "Excel Link Manager popup filter: click on clear all filter group")
        ''' <summary>
        ''' All filter viewModels of a FilterGroup
        ''' </summary>
        Public ReadOnly Filters As ObservableCollection(Of IFilterViewModel)
        Public ReadOnly Property Children As ICollectionView

        ''' <summary>
        ''' Number of selected filters (all)
        ''' </summary>
        Public ReadOnly Property NbSelectedFilters() As Integer
            Get
                Return Filters.AsEnumerable().Count(Function(filter) filter.IsSelected)
            End Get
        End Property


        Public ReadOnly Property Name() As String
        Public Property IsExpanded() As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                If _isExpanded = value Then
                    Return
                End If
                _isExpanded = value
                NotifyPropertyChanged("IsExpanded")
            End Set
        End Property
        Private _isExpanded As Boolean

        Public Property IsHovered() As Boolean
            Get
                Return _isHovered
            End Get
            Set(value As Boolean)
                If _isHovered = value Then
                    Return
                End If
                _isHovered = value
                NotifyPropertyChanged("IsHovered")
            End Set
        End Property
        Private _isHovered As Boolean

        Public ReadOnly Property IsVisible() As Boolean
            Get
                Return Filters.Any(Function(f) f.IsVisible)
            End Get
        End Property

        Public Sub ClearAll()
            Filters.ForEach(Sub(filter) filter.IsSelected = False)
            NotifyPropertyChanged("NbSelectedFilters")
        End Sub

        Public Function GetActiveFilters() As List(Of IFilter)
            Return Filters.Where(Function(filterViewModel) filterViewModel.IsSelected) _
                .Select(Function(filterVM) filterVM.GetFilter()).ToList()
        End Function

        Public Sub SetFiltersVisibility(newSearchText As String)
            Me.SearchText = newSearchText
            UpdateFilters()

            NotifyPropertiesChanged("IsVisible")
        End Sub

        Public Sub UpdateFilters()
            'we update the filters dictionary by adding or removing filters
            Dim filtersBackup = Filters.Where(Function(f) f.IsStillValid()).ToDictionary(Function(filterViewModel) filterViewModel.GetId())
            ' Fresh view models are requested from the source every time, and the old ones only
            ' serve as a record of what was selected.
            Dim newFilters = _filterViewModelSource.GetFilters.ToList()

            For Each filterVm In newFilters
                Dim foundFilterVm As IFilterViewModel = Nothing
                ' For example, if the old view model with id "A" was selected and the source
                ' returns a new one with id "A", the new one starts selected. Ids not seen before
                ' keep the selection the source gave them.
                If filtersBackup.TryGetValue(filterVm.GetId(), foundFilterVm) Then
                    filterVm.IsSelected = foundFilterVm.IsSelected
                End If
            Next

            ' Each new item decides its own visibility from the current search text before it is
            ' added.
            newFilters.ForEach(Sub(filter) filter.UpdateVisibility(SearchText))

            ' Removal must come first: it detaches the handlers from the old items and empties the
            ' list, so AddFilters subscribes only to the new items.
            RemoveFilters()
            AddFilters(newFilters)

            NotifyPropertyChanged("NbSelectedFilters")
        End Sub

        Private Sub AddFilters(filtersToAdd As ICollection(Of IFilterViewModel))
            Filters.AddRange(filtersToAdd)

            'Register to filters propertyChanged only after adding (avoid to listen this event when adding filters)
            Filters.ForEach(Sub(filter)
                                AddHandler filter.PropertyChanged, AddressOf OnFilterPropertyChanged
                            End Sub)
        End Sub

        Private Sub RemoveFilters()
            'Remove property changed before removing filters
            Filters.ForEach(Sub(filter)
                                RemoveHandler filter.PropertyChanged, AddressOf OnFilterPropertyChanged
                            End Sub)
            Filters.Clear()
        End Sub

        Private Sub OnFilterPropertyChanged(sender As Object, args As PropertyChangedEventArgs)
            ' Only selection changes affect the count and the select-all state, so other property
            ' changes are ignored.
            If args.PropertyName = "IsSelected" Then
                NotifyPropertiesChanged({"NbSelectedFilters", "IsSelectAllChecked"})
            End If
        End Sub
    End Class
End Namespace
