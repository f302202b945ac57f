' Shows a filter whose allowed values come from a fixed list of strings as a sorted list of
' checkable entries. Each entry's PropertyChanged is hooked, so any toggle re-reports IsActive and
' raises the selected-values event. The current selection leaves the view model through
' GetActiveFilter, which writes it into the wrapped filter, or through GetFilterValues, and
' SetFilter restores it. UpdatePossibleValues merges a fresh list of values on the main-thread
' dispatcher, keeping selected entries even when they are no longer offered.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports LorviLin.Common.Extensions
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.PossibleValues
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.PowerPoint.Tombstone.Pane.ViewModels.Filters

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Class ContrainedTextFilterViewModel
        Inherits FilterBaseViewModel
        Implements IUpdatableFilterViewModel, ISettableFilterViewModel


        Public ReadOnly Property PossibleValues As ObservableCollection(Of SelectableSearchableViewModel(Of String))

        Public Sub New(filter As IFilter)
            MyBase.New(filter)

            ' Sorting uses the raw value, not the display name, so a null or empty value shown as
            ' "N/A" sorts ahead of the others.
            _PossibleValues = GetPossibleValues(filter).Select(Function(possibleValue) ToSelectableStringViewModel(possibleValue)) _
                                                       .OrderBy(Function(possibleValue) possibleValue.Value) _
                                                       .ToObservableCollection

            ' Every entry needs this handler for IsActive to stay current. UpdatePossibleValues
            ' keeps that true by attaching it to entries it adds and detaching it from entries it
            ' removes.
            PossibleValues.ForEach(
                Sub(possibleValue)
                    AddHandler possibleValue.PropertyChanged, AddressOf OnValueSelected
                End Sub)
        End Sub

        Private Shared Function GetPossibleValues(filter As IFilter) As IList(Of String)
            ' DirectCast throws InvalidCastException unless the filter's PossibleValues is a
            ' ConstrainedTextPossibleValues, so only constrained-text filters can be used here.
            Return DirectCast(filter.PossibleValues, ConstrainedTextPossibleValues).Values
        End Function

        Private Function ToSelectableStringViewModel(possibleValue As String) As SelectableSearchableViewModel(Of String)
            Return New SelectableSearchableViewModel(Of String)(GetFriendlyName(possibleValue), possibleValue)
        End Function

        Private Function GetFriendlyName(possibleValue As String) As String
            ' Null and empty both display as "N/A", while the entry's Value keeps the original, so
            ' selections still match the value the repository supplied.
            If String.IsNullOrEmpty(possibleValue) Then
                Return "N/A"
            End If
            Return possibleValue
        End Function

        ''' <summary>
        ''' This is a deferred query, so each caller sees the selection as it is at the moment of
        ''' the call.
        ''' </summary>
        Private Function SelectedValues() As IEnumerable(Of String)
            Return PossibleValues.Where(Function(possibleValue) possibleValue.Selected) _
                                 .Select(Function(possibleValue) possibleValue.Value)
        End Function

        Public Overrides ReadOnly Property IsActive As Boolean
            Get
                Return SelectedValues.Any
            End Get
        End Property

        Private Sub OnValueSelected(sender As Object,
                                    e As PropertyChangedEventArgs)
            ' Any property change on an entry lands here, not only a change to Selected.
            NotifyPropertiesChanged("IsActive")
            RaiseSelectedValuesChanged()
        End Sub

        Public Overrides Function GetActiveFilter() As IFilter
            ' When nothing is selected it returns Nothing. Otherwise it overwrites FilteredValues
            ' on the shared filter object. For example, with "A" and "C" checked, the filter
            ' carries the list {"A","C"}.
            If Not IsActive Then Return Nothing

            Filter.FilteredValues = New FilteredValues(If(SelectedValues.Any,
                                                          SelectedValues.ToList,
                                                          Nothing))

            Return Filter
        End Function

        Public Overrides Sub ResetFilter()
            PossibleValues.ForEach(
                Sub(possibleValue)
                    possibleValue.Selected = False
                End Sub)
            ' Both names are reported once, after every entry has been cleared.
            NotifyPropertiesChanged("PossibleValues", "IsActive")
        End Sub

        Public Sub SetFilter(values As FilterValues) Implements ISettableFilterViewModel.SetFilter
            Dim valuesToSelect As List(Of String) = values.SelectedValues
            PossibleValues.ForEach(
                Sub(possibleValue)
                    ' List.Contains uses exact, case-sensitive string equality. Entries absent
                    ' from the saved values are unchecked, and saved values with no matching entry
                    ' are ignored.
                    possibleValue.Selected = valuesToSelect.Contains(possibleValue.Value)
                End Sub)
        End Sub

        Public Sub UpdatePossibleValues(aFilter As IFilter) Implements IUpdatableFilterViewModel.UpdatePossibleValues
            ' The values are copied into a new list on the calling thread, so the queued merge
            ' does not read aFilter later.
            Dim newPossibleValues As List(Of String) = GetPossibleValues(aFilter).ToList()

            ' InvokeAsync only queues the merge. This method returns before the bound collection
            ' changes, and the collection is modified on the main-thread dispatcher.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub() UpdatePossibleValues(newPossibleValues))
        End Sub

        Private Sub UpdatePossibleValues(newPossibleValues As List(Of String))
            ' The candidates are materialized before the loop, so the collection is not changed
            ' while it is being enumerated. Example: current {A checked, B, C} and new {C, D}
            ' gives B removed, A kept although no longer offered, C kept, and D added.
            Dim possibleValuesToRemove As List(Of SelectableSearchableViewModel(Of String)) = PossibleValues.Where(Function(vm) Not vm.Selected AndAlso Not IsPossible(newPossibleValues, vm.Value)).ToList()
            For Each possibleValueToRemove As SelectableSearchableViewModel(Of String) In possibleValuesToRemove
                RemoveHandler possibleValueToRemove.PropertyChanged, AddressOf OnValueSelected
                PossibleValues.Remove(possibleValueToRemove)
            Next

            Dim possibleValuesToAdd As List(Of String) = newPossibleValues.Where(Function(possibleValue)
                                                                                     Return Not PossibleValues.Select(Function(possibleValueViewModel) possibleValueViewModel.Value).Contains(possibleValue)
                                                                                 End Function).
                                                                           ToList()

            ' New entries are appended at the end rather than placed in sorted order.
            For Each value As String In possibleValuesToAdd
                Dim newSelectableValue As SelectableSearchableViewModel(Of String) = ToSelectableStringViewModel(value)
                AddHandler newSelectableValue.PropertyChanged, AddressOf OnValueSelected
                PossibleValues.Add(newSelectableValue)
            Next
        End Sub

        Private Shared Function IsPossible(newPossibleValues As List(Of String),
                                           value As String) As Boolean
            Return newPossibleValues.Contains(value)
        End Function

        Protected Overrides Function GetFilterValues() As FilterValues
            ' This builds the same selection as SelectedValues, materialized into a list for the
            ' saved filter values.
            Return FilterValues.FromSelectedValues(PossibleValues.Where(Function(possibleValue) possibleValue.Selected).Select(Function(possibleValue) possibleValue.Value).ToList())
        End Function
    End Class
End Namespace
