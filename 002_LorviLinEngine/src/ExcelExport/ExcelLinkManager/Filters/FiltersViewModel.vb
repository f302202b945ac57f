' Holds the state of the filter popup over a list of filter groups and turns the groups'
' selections into one active filter. While the popup is open, search text only changes which
' filters are shown. The active filter is rebuilt when IsOpen turns False, and by ClearAll or
' RefreshActiveFilters once the popup is closed. Each rebuild wraps every group's active filters
' in an AggregateFilterUnion, combines those in an AggregateFilterIntersection, sends usage
' statistics and raises FilterChanged. Group PropertyChanged events pass on the selected count and
' collapse the other groups when one is expanded with an empty search.
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Extensions
Imports LorviLin.Stats.Tracking
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Namespace ExcelExport.ExcelLinkManager.Filters
Public Class FiltersViewModel
    Inherits NotifyPropertyChangedBase
    Implements IFiltersViewModel

    Public Event FilterChanged As IFiltersViewModel.FilterChangedEventHandler Implements IFiltersViewModel.FilterChanged
    ''' <summary>
    ''' The caller's list is kept by reference, and each group in it is subscribed here, so a group
    ''' added to the list later gets no handler. ActiveFilter stays Nothing until the first rebuild.
    ''' </summary>
    Public Sub New(filterGroupViewModels As System.Collections.Generic.List(Of FilterGroupViewModel))
        FilterGroups = filterGroupViewModels
        FilterGroups.ForEach(Sub(filterGroupViewModel) AddHandler filterGroupViewModel.PropertyChanged, AddressOf OnFilterGroupPropertyChanged)
        UpdateFiltersGroup()
    End Sub
    Public Property ClearSearch As ICommand = New ActionCommand(Sub() SearchText = String.Empty, True, "Excel Link Manager popup filter: clear search bar")
    Public Property ClearAllCommand As ICommand = New ActionCommand(AddressOf ClearAll, True, "Excel Link Manager popup filter: click on clear all")
    Public ReadOnly Property FilterGroups As System.Collections.Generic.List(Of FilterGroupViewModel)

    Public ReadOnly Property NbSelectedFilters As Integer Implements IFiltersViewModel.NbSelectedFilters
        Get
            ' Sum over all groups: groups with 2 and 3 selected filters give 5. Its change notice
            ' comes from OnFilterGroupPropertyChanged.
            Return FilterGroups.Sum(Function(filterGroup) filterGroup.NbSelectedFilters)
        End Get
    End Property
    Private _activeFilter As IFilter
    Public ReadOnly Property ActiveFilter As IFilter Implements IFiltersViewModel.ActiveFilter
        Get
            Return _activeFilter
        End Get
    End Property

    Public ReadOnly Property AnyVisibleFilter As Boolean
        Get
            Return FilterGroups.Any(Function(filterGroup) filterGroup.IsVisible)
        End Get
    End Property
    Private _isOpen As Boolean
    Public Property IsOpen As Boolean
        Get
            Return _isOpen
        End Get
        Set(value As Boolean)
            ' The field is set before the calls below because SetNewActiveFilters returns at once
            ' while IsOpen is True. Closing therefore rebuilds the active filter, and opening only
            ' resets the search and refreshes the groups.
            _isOpen = value
            If _isOpen Then
                RefreshContent()
            End If

            If Not _isOpen Then
                SetNewActiveFilters()
            End If
            NotifyPropertyChanged("IsOpen")
        End Set
    End Property
    Private _searchText As String
    Public Property SearchText As String
        Get
            Return _searchText
        End Get
        Set(value As String)
            _searchText = value
            SetFiltersVisibility()
            NotifyPropertyChanged("SearchText")
            ' AnyVisibleFilter is computed from the groups' visibility, so it is announced each
            ' time the search text changes.
            NotifyPropertyChanged("AnyVisibleFilter")
        End Set
    End Property

    Public Sub RefreshActiveFilters() Implements IFiltersViewModel.RefreshActiveFilters
        UpdateFiltersGroup()
        SetNewActiveFilters()
    End Sub
    Public Sub ClearAll() Implements IFiltersViewModel.ClearAll
        SearchText = String.Empty
        FilterGroups.ForEach(Sub(filterGroup) filterGroup.ClearAll())
        SetNewActiveFilters()
    End Sub
    Private Sub OnFilterGroupPropertyChanged(ByVal sender As Object, ByVal args As PropertyChangedEventArgs)
        Dim filterGroupViewModel As FilterGroupViewModel = DirectCast(sender, FilterGroupViewModel)
        Select Case args.PropertyName
            Case "NbSelectedFilters"
                NotifyPropertyChanged("NbSelectedFilters")
            Case "IsExpanded"
                ' With an empty search, expanding a group collapses every other group, while
                ' search results can keep several groups open. Collapsing sets IsExpanded to
                ' False, which fails this check, so it cannot cascade.
                If filterGroupViewModel.IsExpanded AndAlso String.IsNullOrEmpty(_searchText) Then
                    FilterGroups.Where(Function(vm) vm IsNot filterGroupViewModel).ForEach(Sub(vm) vm.IsExpanded = False)
                End If
            Case Else
                Return
        End Select
    End Sub
    Private Sub SetFiltersVisibility()
        FilterGroups.ForEach(Sub(filterGroup) filterGroup.SetFiltersVisibility(_searchText))
    End Sub
    Private Sub UpdateFiltersGroup()
        FilterGroups.ForEach(Sub(filterGroupViewModel) filterGroupViewModel.UpdateFilters())
    End Sub
    Private Sub SetNewActiveFilters()
        ' While the popup is open, selections stay pending and become the active filter when it
        ' closes.
        If IsOpen Then
            Return
        End If
        Dim filters As System.Collections.Generic.List(Of IFilter) = FilterGroups.Select(Function(filterGroup) New AggregateFilterUnion(filterGroup.GetActiveFilters())).OfType(Of IFilter).ToList()
        Dim newFilter As AggregateFilterIntersection = New AggregateFilterIntersection(filters)
        ' Statistics are sent before _activeFilter is replaced, so the new filter is compared with
        ' the previous one.
        SendChangedFiltersStats(newFilter)
        _activeFilter = newFilter
        Dim lastEditFilterGroup As FilterGroupViewModel = FilterGroups.FirstOrDefault(Function(f) f.Name = ExcelCommonMessages.ExcelLinkManager.LastUpdate)
        If lastEditFilterGroup IsNot Nothing Then
            ' Kept for the next rebuild so that the last-update statistic is sent only when that
            ' group's selection changed.
            _previousLastUpdateDateFilter = lastEditFilterGroup.GetActiveFilters()
        End If
        RaiseEvent FilterChanged(_activeFilter)
    End Sub
    Private Sub SendChangedFiltersStats(newFilters As AggregateFilterIntersection)
        If newFilters.Equals(_activeFilter) Then
            Return
        End If
        Call StatsTracker.TrackSingleAction(LorviLinActions.PPTXLLinkManagerFilterValueSelection)
        Dim lastEditFilterGroup As FilterGroupViewModel = FilterGroups.FirstOrDefault(Function(f) f.Name = ExcelCommonMessages.ExcelLinkManager.LastUpdate)
        If lastEditFilterGroup Is Nothing Then
            Return
        End If
        Dim newLastEditFilter As System.Collections.Generic.List(Of IFilter) = lastEditFilterGroup.GetActiveFilters()
        ' SequenceEqual depends on order, so the same filters in a different order count as a
        ' change. The initial empty list matches a group with no active filters.
        If newLastEditFilter.SequenceEqual(_previousLastUpdateDateFilter) Then
            Return
        End If
        Call StatsTracker.TrackSingleAction(LorviLinActions.PPTXLLinkManagerLastUpdateFilterSelection)
    End Sub
    Private Sub RefreshContent()
        SearchText = String.Empty
        ' Setting SearchText already applied visibility. It is applied again after UpdateFilters
        ' so that the refreshed filters also get the empty search.
        UpdateFiltersGroup()
        SetFiltersVisibility()
    End Sub
    Private _previousLastUpdateDateFilter As System.Collections.Generic.List(Of IFilter) = New System.Collections.Generic.List(Of IFilter)()
End Class
End Namespace
