Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.Tombstone.Pane.ViewModels.Filters
    ''' <summary>
    ''' What every filter of the tombstone and library panes shares: the filter it edits, its
    ''' visibility and selection, the change event and the conversion to an active or saved filter.
    ''' </summary>
    Public MustInherit Class FilterBaseViewModel
        Inherits NotifyPropertyChangedBase
        Implements IFilterViewModel

        Public Event SelectedValuesChanged() Implements IFilterViewModel.SelectedValuesChanged

        Public ReadOnly Property Filter As IFilter Implements IFilterViewModel.Filter

        Public Property IsVisible As Boolean = True Implements IFilterViewModel.IsVisible

        Public Property Selected As Boolean Implements IFilterViewModel.Selected

        Public Property IsRefreshing As Boolean Implements IFilterViewModel.IsRefreshing

        ''' <summary>Whether items with no value for this field also pass the filter.</summary>
        Public Property GetNullValues As Boolean

        Public ReadOnly Property FriendlyName As String Implements IFilterViewModel.FriendlyName
            Get
                Return Filter.Field.Name
            End Get
        End Property

        Public ReadOnly Property ResetFilterCommand As ICommand Implements IFilterViewModel.ResetFilterCommand

        Public MustOverride ReadOnly Property IsActive As Boolean Implements IFilterViewModel.IsActive

        Protected Sub New(filter As IFilter)
            Me.Filter = filter
            ResetFilterCommand = New ActionCommand(Sub(o) ResetFilter(), True, "Reset filter")
        End Sub

        Public MustOverride Function GetActiveFilter() As IFilter Implements IFilterViewModel.GetActiveFilter

        Public MustOverride Sub ResetFilter() Implements IFilterViewModel.ResetFilter

        Protected MustOverride Function GetFilterValues() As FilterValues

        Public Function ToSavedFilter() As SavedFilter Implements IFilterViewModel.ToSavedFilter
            Return New SavedFilter(Filter.Field.Name, GetFilterValues())
        End Function

        Protected Sub RaiseSelectedValuesChanged()
            RaiseEvent SelectedValuesChanged()
        End Sub

        ''' <summary>The filters that are narrowed, in the order given; inactive ones are left out.</summary>
        Public Shared Function GetActiveFilters(filterViewModels As IEnumerable(Of IFilterViewModel)) As List(Of IFilter)
            Return filterViewModels.Select(Function(filterViewModel) filterViewModel.GetActiveFilter()).Where(Function(filter) filter IsNot Nothing).ToList()
        End Function
    End Class
End Namespace
