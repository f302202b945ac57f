Imports LorviLin.ContentRepository.FilteringModel

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    ''' <summary>
    ''' Builds the filter view model of a dynamic library filter from the type of its field: dates
    ''' and numbers get a range, every other field a list of values.
    ''' </summary>
    Public Class SettableFilterViewModelFactory
        Implements ISettableFilterViewModelFactory

        Public Function CreateFilterViewModel(filter As IFilter) As ISettableFilterViewModel Implements ISettableFilterViewModelFactory.CreateFilterViewModel
            Select Case filter.Field.Type
                Case FieldType.Date
                    Return New DateFilterViewModel(filter)
                Case FieldType.Double
                    Return New DoubleFilterViewModel(filter)
                Case Else
                    Return New ContrainedTextFilterViewModel(filter)
            End Select
        End Function
    End Class
End Namespace
