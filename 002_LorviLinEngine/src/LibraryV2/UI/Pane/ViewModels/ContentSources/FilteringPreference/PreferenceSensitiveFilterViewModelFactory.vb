' Decorates another filter view model factory: the inner factory builds each view model, then a
' stored selection preference is applied to it if one matches the filter's field name. The
' preference list is kept as the reference the constructor receives, not copied.
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels.ContentSources.Filters

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.FilteringPreference
    Public Class PreferenceSensitiveFilterViewModelFactory
        Implements ISettableFilterViewModelFactory

        Private ReadOnly _filterViewModelFactory As ISettableFilterViewModelFactory
        Private ReadOnly _filterSelectionPreferences As List(Of FilterSelectionPreference)

        Public Sub New(filterViewModelFactory As ISettableFilterViewModelFactory, filterSelectionPreferences As List(Of FilterSelectionPreference))
            _filterViewModelFactory = filterViewModelFactory
            _filterSelectionPreferences = filterSelectionPreferences
        End Sub

        Public Function CreateFilterViewModel(filter As IFilter) As ISettableFilterViewModel Implements ISettableFilterViewModelFactory.CreateFilterViewModel
            Dim filterModel = Me._filterViewModelFactory.CreateFilterViewModel(filter)

            ' Matching is by the created model's filter field name; with no match, the inner
            ' factory's default selection is kept unchanged.
            If Not Me._filterSelectionPreferences.Any(Function(preference) preference.Name = filterModel.Filter.Field.Name) Then
                Return filterModel
            End If

            ' If several preferences share a name, the first in list order wins.
            Dim filterPreference = Me._filterSelectionPreferences.First(Function(preference) preference.Name = filterModel.Filter.Field.Name)
            filterModel.Selected = filterPreference.Selected
            Return filterModel
        End Function
    End Class
End Namespace
