' Holds a pane's sort settings: the sortable fields, the chosen field and the direction. Filters
' on list-like or unsupported fields are dropped, the rest are wrapped, and one wrapper is marked
' selected, keeping a previous field name where possible. Changing the direction or the field sets
' a dirty flag, and Update runs the sort callback only when that flag is set.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerpointToolbox.Tombstone.Pane.ViewModels
	Public Class SortingViewModel
		Inherits NotifyPropertyChangedBase

		''' <summary>
		''' Fields holding lists or unsupported values, which the sorter cannot compare, are never
		''' offered as sort fields.
		''' </summary>
		Private Shared ReadOnly FieldTypesToExclude As New List(Of FieldType) From {FieldType.ConstrainedTextList, FieldType.Unsupported}

		Private ReadOnly _onSort As Action

		Private _selectedFilter As SortingFilterViewModel

		Private _isAscending As Boolean

		''' <summary>
		''' Set by the IsAscending and SelectedFilter setters and cleared at the end of each Update.
		''' </summary>
		Private _valueChanged As Boolean

#Region "Properties"

		Public Property IsAscending As Boolean
			Get
				Return _isAscending
			End Get
			Set(value As Boolean)
				If _isAscending = value Then
					Return
				End If

				_isAscending = value
				_valueChanged = True
				NotifyPropertyChanged("IsAscending")
			End Set
		End Property

		Private _availableFilters As List(Of SortingFilterViewModel)

		Public Property AvailableFilters As List(Of SortingFilterViewModel)
			Get
				Return _availableFilters
			End Get
			Private Set(value As List(Of SortingFilterViewModel))
				If ReferenceEquals(_availableFilters, value) Then
					Return
				End If

				_availableFilters = value
				NotifyPropertyChanged("AvailableFilters")
			End Set
		End Property

		''' <summary>
		''' Flipping the direction always sets the dirty flag, so the following Update runs the
		''' sort.
		''' </summary>
		Public ReadOnly Property ToggleSortCommand As ICommand = New ActionCommand(Sub()
			Me.IsAscending = Not Me.IsAscending
			Me.Update()
		End Sub, True, "Sort content items")

		Public Property SelectedFilter As SortingFilterViewModel
			Get
				Return _selectedFilter
			End Get
			Set(value As SortingFilterViewModel)
				If _selectedFilter Is value Then
					Return
				End If

				_selectedFilter = value
				_valueChanged = True
				NotifyPropertyChanged("SelectedFilter")
			End Set
		End Property

#End Region

#Region "Constructor"

		Public Sub New(availableFilters As IEnumerable(Of IFilter), onSort As Action)
			Me._onSort = onSort
			Me.AvailableFilters = CreateSortingFilterViewModels(availableFilters)
			UpdateSelectedFilter(String.Empty)
		End Sub

#End Region

#Region "Methods"

		Public Sub Update()
			' Single throws unless exactly one wrapper has Selected set, including when the list
			' is empty. Nothing here clears the flag on the other wrappers.
			Me.SelectedFilter = Me.AvailableFilters.Single(Function(f) f.Selected)

			If _valueChanged Then
				_onSort.Invoke()
			End If

			' Cleared even when nothing changed, so a repeated Update with the same selection does
			' not sort again.
			_valueChanged = False
		End Sub

		''' <summary>
		''' Counts the selected results, for SelectedCount.
		''' </summary>
		Friend Property CountSelected As Func(Of Integer) = Function() 0

		Public ReadOnly Property SelectedCount As Integer
			Get
				Return CountSelected.Invoke()
			End Get
		End Property

		Public Sub UpdateCount()
			NotifyPropertyChanged("SelectedCount")
		End Sub

		Public Sub UpdateAvailableFilters(filters As List(Of IFilter))
			AvailableFilters = CreateSortingFilterViewModels(filters)
			' SelectedFilter still points to a wrapper from the old list, so its field name is
			' carried over to find the matching wrapper in the new list.
			Dim selectedFieldName = SelectedFilter?.Filter?.Field?.Name
			UpdateSelectedFilter(selectedFieldName)
			' Raised by hand because UpdateSelectedFilter writes the backing field and bypasses
			' the setter, which also leaves the dirty flag untouched.
			NotifyPropertyChanged("SelectedFilter")
		End Sub

		Private Shared Function CreateSortingFilterViewModels(filters As IEnumerable(Of IFilter)) As List(Of SortingFilterViewModel)
			Return filters.
					Where(Function(f) Not FieldTypesToExclude.Contains(f.Field.Type)).
					Select(Function(filter) New SortingFilterViewModel(filter)).
					ToList()
		End Function

		Private Sub UpdateSelectedFilter(ByVal previousFilterName As String)
			Me._selectedFilter = GetBestMatchOrDefaultFilter(previousFilterName)
			If Me._selectedFilter IsNot Nothing Then
				Me._selectedFilter.Selected = True
			End If
		End Sub

		Private Function GetBestMatchOrDefaultFilter(filterName As String) As SortingFilterViewModel
			If Me.AvailableFilters Is Nothing OrElse Not Me.AvailableFilters.Any() Then
				Return Nothing
			End If

			Dim bestMatch As SortingFilterViewModel
			If String.IsNullOrEmpty(filterName) Then
				bestMatch = Nothing
			Else
				' Exact, case-sensitive name match; if names repeat, the first one wins.
				bestMatch = Me.AvailableFilters.FirstOrDefault(Function(f) f.Filter.Field.Name = filterName)
			End If

			' When there is no match, the first filter is used, so a non-empty list always yields
			' a selection.
			Return If(bestMatch, Me.AvailableFilters.First())
		End Function

#End Region
	End Class
End Namespace
