' Holds the filter state for a content source pane: the field list, the filter list and the filter
' view models that the factory builds from them, all loaded once through a resettable task
' monitor. Text search, saved searches and filter selections all end in the injected results
' callback. A saved search applied before loading finishes is kept in AppliedSearch and replayed
' by OnFiltersRetrieved. Handlers attached to each filter view model feed selection and value
' changes back into visibility updates and background refreshes of the allowed values.
Imports System.Threading.Tasks
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Connectors
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
Imports LorviLin.Engine.PowerPoint.Tombstone.Pane.ViewModels.Filters
Imports LorviLin.Engine.Tools.UI.WPF
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Stats.Tracking
Imports System.Windows.Input
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources
Public Class ContentSourceFiltersViewModel
	Inherits NotifyPropertyChangedBase

	Private ReadOnly _savedSearchService As SavedSearchService
	Private ReadOnly _contentProviderService As IContentProviderReadServiceWithTemplates
	Private ReadOnly _updateResults As Action
	Private ReadOnly _filterViewModelFactory As ISettableFilterViewModelFactory
	''' <summary>
	''' How many leading filters get selected when loading finishes with none selected. With fewer
	''' filters than this, Take just selects all of them.
	''' </summary>
	Private Const DefaultNumberOfVisibleFilters = 4

	Public ReadOnly Property Features As DataSourceFeatures
		Get
			Return _contentProviderService.Features
		End Get
	End Property

	''' <summary>
	''' Allow to get available fields
	''' </summary>
	Public Property Fields As List(Of IField)

	Public ReadOnly Property MessageAreaViewModel As MessageAreaViewModel

	''' <summary>
	'''    Filters
	''' </summary>
	Public Property Filters As List(Of IFilter)

	Public ReadOnly Property IsLoaded As Boolean
		Get
			' Reflects completion of the monitor, not success; ActiveFilters checks
			' IsSuccessfullyCompleted instead.
			Return FiltersTaskMonitor.IsCompleted()
		End Get
	End Property

	Public ReadOnly Property AnySelectedFilter As Boolean
		Get
			' The completion check short-circuits, so FilterViewModels is not inspected while
			' loading is still in progress.
			Return FiltersTaskMonitor.IsCompleted AndAlso FilterViewModels.Any(Function(f) f.Selected)
		End Get
	End Property


	Public ReadOnly Property AnyFiltering As Boolean
		Get
			' Is true when any filter is active after loading; otherwise it falls back to the
			' text. For example, before loading with TextSearch "abc", the first test is False and
			' the result is True.
			Return If(FiltersTaskMonitor.IsCompleted AndAlso FilterViewModels.Any(Function(f) f.IsActive),
				True,
				Not String.IsNullOrEmpty(TextSearch))
		End Get
	End Property

	Public ReadOnly Property FiltersTaskMonitor As ResetableTaskMonitor(Of List(Of ISettableFilterViewModel))
	Public ReadOnly Property ActiveFilters As List(Of IFilter)
		Get
			Return GetActiveFiltersOrEmptyList()
		End Get
	End Property

	Private Function GetActiveFiltersOrEmptyList() As List(Of IFilter)
		' Until loading succeeds this returns a fresh empty list, so callers never get Nothing.
		If FiltersTaskMonitor.IsSuccessfullyCompleted Then
			Return FilterBaseViewModel.GetActiveFilters(FiltersTaskMonitor.Result)
		End If

		Return New List(Of IFilter)
	End Function

	''' <summary>
	''' Starts empty so that Any, All and ForEach work before loading; GetFiltersAsync replaces the
	''' whole list.
	''' </summary>
	Public Property FilterViewModels As List(Of ISettableFilterViewModel) = New List(Of ISettableFilterViewModel)()

	Public ReadOnly Property SaveSearchCommand As ICommand = New ActionCommand(AddressOf SaveSearch, handleExceptions:=True, "Content source save search")
	Public ReadOnly Property ClearSearchCommand As ICommand = New ActionCommand(AddressOf ClearSearch, handleExceptions:=True, "Content source clear search")

	''' <summary>
	''' Every apply through this command also records the FilterDateApplied stats action, whichever
	''' filters changed.
	''' </summary>
	Public ReadOnly Property ApplyFiltersCommand As ICommand = New ActionCommand(Sub()
																					 StatsTracker.TrackSingleAction(LorviLinActions.FilterDateApplied)
																					 ApplyFilters()
																				 End Sub, handleExceptions:=True, "Apply filters")

	Public ReadOnly Property UpdateSelectedFiltersCommand As ICommand = New ActionCommand(AddressOf UpdateSelectedFilters, handleExceptions:=True, "Content sources update selected filters")
	Public ReadOnly Property ClearSearchBarCommand As ICommand = New ActionCommand(AddressOf ClearSearchBar, handleExceptions:=True, "Content Source clear search bar")

	Private _textSearch As String
	Private _appliedSearch As SavedSearch

	Public Property TextSearch As String
		Get
			Return _textSearch
		End Get
		Set
			' VB string equality treats Nothing and "" as equal. Setting "" over Nothing therefore
			' changes nothing, and the saved search is not cleared.
			If value = _textSearch Then
				Return
			End If

			_textSearch = value
			' Results refresh at once only for empty text on providers that store selection; a
			' non-empty text waits for an explicit apply.
			If ShouldShowStoredItems() Then
				UpdateResults()
			End If

			' Any text change detaches the applied saved search. ApplySavedSearch reassigns it
			' afterwards for that reason.
			ClearAppliedSearch()
			NotifyPropertiesChanged("AnyFiltering", "TextSearch")
		End Set
	End Property

	Private Function ShouldShowStoredItems() As Boolean
		Return String.IsNullOrEmpty(_textSearch) AndAlso _contentProviderService.Features.HasFlag(DataSourceFeatures.StoreSelection)
	End Function

	Public Property AppliedSearch As SavedSearch
		Get
			Return _appliedSearch
		End Get
		Set
			_appliedSearch = Value
			NotifyPropertyChanged(NameOf(AppliedSearch))
		End Set
	End Property

	Public ReadOnly Property AreAnyAvailableFilters As Boolean
		Get
			Return FilterViewModels.Any( _
			Function(f) f.Filter.Field.IsFilterable)
		End Get
	End Property

	Sub New(contentProviderService As IContentProviderReadServiceWithTemplates, updateResults As Action, messageAreaViewModel As MessageAreaViewModel, onFiltersFailure As Action, filterViewModelFactory As ISettableFilterViewModelFactory, savedSearchService As SavedSearchService)
		_updateResults = updateResults
		_MessageAreaViewModel = messageAreaViewModel
		_filterViewModelFactory = filterViewModelFactory
		_contentProviderService = contentProviderService
		' GetFiltersAsync does the work, OnFiltersRetrieved handles success and onFiltersFailure
		' handles failure. The task is started only by ResetFiltersTaskMonitor.
		_FiltersTaskMonitor = TaskMonitorFactory.BuildResetable(AddressOf GetFiltersAsync, False, AddressOf OnFiltersRetrieved, onFiltersFailure, Nothing)
		_savedSearchService = savedSearchService
	End Sub

	Public Sub ClearAppliedSearch()
		AppliedSearch = Nothing
	End Sub

	Public Sub Apply(savedSearch As SavedSearch)
		AppliedSearch = savedSearch
		' If filters are not loaded yet, the search is only stored; OnFiltersRetrieved replays it
		' once loading succeeds.
		If FiltersTaskMonitor.IsSuccessfullyCompleted Then
			ApplySavedSearch()
		End If
	End Sub

	Private Sub ApplySavedSearch()
		Dim search = AppliedSearch
		If search Is Nothing Then
			Return
		End If

		' Resetting first keeps values from an earlier search from leaking into this one. Setting
		' TextSearch clears AppliedSearch, so it is restored before ApplyFilters runs.
		ResetFilters()
		UpdateSearchTextAndFilters(search)
		AppliedSearch = search
		ApplyFilters()
	End Sub

	Private Sub UpdateSearchTextAndFilters(savedSearch As SavedSearch)
		TextSearch = savedSearch.SearchedText
		UpdateFilters(savedSearch)
	End Sub
	Private Sub UpdateFilters(savedSearch As SavedSearch)
		For Each filter In savedSearch.Filters
			Dim currentFilter = filter
			' Filters are matched by field name. A saved filter with no matching view model is
			' logged and skipped, and SingleOrDefault throws if two view models share a name.
			Dim filterViewModel = FilterViewModels.SingleOrDefault(Function(vm) currentFilter.Name = vm.Filter.Field.Name)
			If filterViewModel IsNot Nothing Then
				' Setting Selected raises PropertyChanged, and the handler from AddFilterHandlers
				' reruns UpdateSelectedFilters, so the filter becomes visible.
				filterViewModel.Selected = True
				filterViewModel.SetFilter(filter.Value)
			Else
				Log.Error($"ApplySavedSearch: Missing filter named '{filter.Name}'")
			End If
		Next
	End Sub

	Private Sub SaveSearch()
		Log.Info($"{NameOf(ContentSourceFiltersViewModel)}: Saving search")
		Dim savedCustomFiltersNames = _savedSearchService.GetSavedSearchesNames().ToList()
		Dim searchName = SavedSearchUserInteractionHelper.GetSavedSearchName(Messages.LibraryV2.SavedSearches.SaveSearchInputBoxTitle, Messages.LibraryV2.SavedSearches.SaveSearchInputBoxDescription, Messages.LibraryV2.SavedSearches.ActionButtonLabel, savedCustomFiltersNames)

		' A Nothing name from the prompt ends the save with nothing stored.
		If searchName Is Nothing Then
			Return
		End If
		' Only active filters are persisted, together with the data source location, the current
		' time and the search text.
		Dim savedFilters = FilterViewModels.Where(Function(f) f.IsActive).Select(Function(f) f.ToSavedFilter()).ToList()
		Dim searchToSave = SavedSearch.CreateNew(searchName, _contentProviderService.GetDataSourceLocation(), Date.Now, TextSearch, savedFilters)
		_savedSearchService.SaveSearch(searchToSave)
		DiplaySavedSearchNotification()

		' Filters are already loaded here, so Apply replays the new search immediately and marks
		' it applied.
		Apply(searchToSave)
	End Sub

	Private Shared Sub DiplaySavedSearchNotification()
		Dim toasterDisplayer = NinjectHelpers.NinjectKernel.Get(Of IToasterDisplayer)()
		Dim toasterViewModel = New ToasterViewModel(Messages.LibraryV2.SavedSearches.SearchSuccessfullySavedDescription, Messages.LibraryV2.SavedSearches.SearchSuccessfullySaved)
		toasterDisplayer.Display(toasterViewModel, Nothing)
	End Sub

	Private Sub ClearSearch()
		Log.Info($"{NameOf(ContentSourceFiltersViewModel)}: Clearing search")
		' Text is cleared and filters reset before a single ApplyFilters, which refreshes results
		' and notifications once.
		ClearSearchBar()
		ResetFilters()
		ApplyFilters()
	End Sub

	Friend Sub ClearSearchBar()
		TextSearch = String.Empty
		' When the text was already empty the setter returns early, so this check still refreshes
		' results for stored-selection providers.
		If ShouldShowStoredItems() Then
			UpdateResults()
		End If
	End Sub


	Private Sub ResetFilters()
		FilterViewModels.ForEach(Sub(vm)
									 vm.ResetFilter()
								 End Sub)
	End Sub

	Private Sub ApplyFilters()
		' Results update first. The refresh of allowed values runs in the background without being
		' awaited, so exceptions there do not reach this command.
		UpdateResults()
		RefreshConstrainedTextValueOfSelectedFiltersAsync().FireAndForget
		NotifyPropertyChanged(NameOf(ActiveFilters))
		NotifyPropertyChanged(NameOf(AnyFiltering))
	End Sub

	Private Sub OnFiltersRetrieved()
		' A pending saved search is replayed first, so its selections count before the
		' no-selection check. With no saved search and nothing selected, the first four filters
		' get selected.
		ApplySavedSearch()

		If NotFilterIsSelected() Then
			SelectTheDefaultNumberOfFilters()
		End If

		UpdateSelectedFilters()
		UpdateResults()
		NotifyPropertiesChanged(NameOf(AnySelectedFilter), NameOf(AnyFiltering), NameOf(IsLoaded), NameOf(AnyFiltering))
	End Sub

	Private Sub SelectTheDefaultNumberOfFilters()
		FilterViewModels.Take(DefaultNumberOfVisibleFilters).ForEach(
		Sub(f)
			f.Selected = True
		End Sub)
	End Sub


	Private Function NotFilterIsSelected() As Boolean
		' All returns True for an empty list, so an empty filter set still goes through the
		' default selection, which then selects nothing.
		Return FilterViewModels.All(
			Function(filterViewModel)
				Return Not filterViewModel.Selected
			End Function)
	End Function

	Private Sub UpdateResults()
		_updateResults.Invoke()
	End Sub

	Friend Sub InitializeIfNeeded()
		' Fields stays Nothing only until the first load. Both success and the failure path set
		' it, so loading starts at most once through this method.
		If Fields Is Nothing Then
			ResetFiltersTaskMonitor()
		End If
	End Sub


	Private Sub ResetFiltersTaskMonitor()
		FiltersTaskMonitor.ResetAndStartTask()
		NotifyPropertiesChanged(NameOf(AnySelectedFilter), NameOf(AnyFiltering), NameOf(IsLoaded), NameOf(AnyFiltering))
	End Sub

	Private Sub OnFiltersSelectedValuesChanged()
		' A change to filter values by the user detaches the saved search, just as text edits do.
		ClearAppliedSearch()
		RefreshConstrainedTextValueOfSelectedFiltersAsync().FireAndForget
		NotifyPropertyChanged(NameOf(AnyFiltering))
	End Sub

	''' <summary>
	''' Update which filters are displayed, depending on <see cref="ISettableFilterViewModel.Selected"/>
	'''	The consequence is that the content of the displayed collapsed is reset
	''' </summary>
	Private Sub UpdateSelectedFilters()
		Log.Info($"{NameOf(ContentSourceFiltersViewModel)}: Filters visibility updated")
		' Before loading completes, FilterViewModels may still be the initial empty list, so there
		' is nothing to update.
		If Not FiltersTaskMonitor.IsCompleted Then
			Return
		End If


		' A filter that was deselected but still has an active value gets reset, so hidden filters
		' never keep constraining results.
		Dim notSelectedVisibleFilters = FilterViewModels.Where(Function(vm) Not vm.Selected AndAlso ActiveFilters.Contains(vm.Filter))

		notSelectedVisibleFilters.ForEach(
			Sub(vm)
				'could not use ClearSourcesAndResetSelectedFilterCommand because _selectedValues are filled after viewmodel.selectedValue set from the ui
				vm.ResetFilter()
			End Sub)

		FilterViewModels.ForEach(
			Sub(f)
				' Visibility simply mirrors Selected after the reset.
				f.IsVisible = f.Selected
			End Sub)

		NotifyPropertiesChanged(NameOf(AnySelectedFilter), NameOf(AnyFiltering))
	End Sub

	Private Async Function RefreshConstrainedTextValueOfSelectedFiltersAsync() As Task
		Log.Info("Start refreshing filters")

		Dim allTasks As IEnumerable(Of Task)

		' Only selected filters that support updating are refreshed; their requests run
		' concurrently and WhenAll waits for all of them.
		Dim selectedSingleValueFilter = FilterViewModels.OfType(Of IUpdatableFilterViewModel) _
			.Where(Function(vm) vm.Selected)

		allTasks = From vm In selectedSingleValueFilter
				   Select RefreshSingleFilterAsync(vm)

		Await Threading.Tasks.Task.WhenAll(allTasks)

		Log.Info("Finished refreshing filters")
	End Function

	Private Async Function GetFiltersAsync() As Task(Of List(Of ISettableFilterViewModel))
		Log.Info($"{NameOf(ContentSourceFiltersViewModel)}: Loading filters...")
		Try
			' Fields and filters are fetched one after the other. Each assignment replaces the
			' earlier list.
			Me.Fields = Await _contentProviderService.GetOrderedFieldsAsync()
			Me.Filters = Await _contentProviderService.GetOrderedFiltersAsync(Nothing)

			Log.Info($"{NameOf(ContentSourceFiltersViewModel)}: Filters retrieved!")
			' Filters whose field type is Unsupported never reach the factory, so they get no view
			' model.
			Me.FilterViewModels = Me.Filters _
				.Where(Function(filter As IFilter) filter.Field.Type <> FieldType.Unsupported) _
				.Select(AddressOf _filterViewModelFactory.CreateFilterViewModel) _
				.ToList()

			Me.FilterViewModels.ForEach(AddressOf AddFilterHandlers)
			Me.FilterViewModels.ForEach(AddressOf AddSelectValuesChangedHandler)
			Me.FilterViewModels.ForEach(
				Sub(f)
					' Every filter starts hidden; OnFiltersRetrieved later calls
					' UpdateSelectedFilters, which shows the selected ones.
					f.IsVisible = False
				End Sub)
			NotifyPropertiesChanged(NameOf(Me.FilterViewModels), NameOf(Me.AreAnyAvailableFilters))
			Return Me.FilterViewModels
		Catch ex As Exception
			Log.[Error]("Failed to retrieve filters", ex)
			' On failure, empty lists replace Fields and Filters so InitializeIfNeeded does not
			' start again. The rethrow lets the monitor see the failure.
			Me.Fields = New List(Of IField)()
			Me.Filters = New List(Of IFilter)()
			Throw
		End Try
	End Function


	Private Async Function RefreshSingleFilterAsync(vm As IUpdatableFilterViewModel) As Task
		' Allowed values for this field are recomputed against the currently active filters, so
		' each filter narrows what the others offer.
		Dim refreshedFilter = Await _contentProviderService.GetFilterWithUpdatedPossibleValuesAsync(vm.Filter.Field, ActiveFilters)
		vm.UpdatePossibleValues(refreshedFilter)
	End Function

	Private Sub AddFilterHandlers(filterViewModel As ISettableFilterViewModel)
		AddHandler filterViewModel.PropertyChanged,
			Sub(s, e)
				' Only changes to Selected matter here; any other property change is ignored.
				If e.PropertyName = NameOf(filterViewModel.Selected) Then
					UpdateSelectedFilters
				End If
			End Sub
	End Sub

	Private Sub AddSelectValuesChangedHandler(filterViewModel As ISettableFilterViewModel)
		AddHandler filterViewModel.SelectedValuesChanged, AddressOf OnFiltersSelectedValuesChanged
	End Sub

End Class
End Namespace
