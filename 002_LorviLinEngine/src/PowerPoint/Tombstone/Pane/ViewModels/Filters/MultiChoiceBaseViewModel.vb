Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.Tools.UI.WPF

Namespace PowerPoint.Tombstone.Pane.ViewModels.Filters
    ''' <summary>
    ''' A filter whose values are ticked in a multi-choice list. It is active while a value is
    ''' ticked, and then filters on the ticked values.
    ''' </summary>
    Public MustInherit Class MultiChoiceBaseViewModel
        Inherits FilterBaseViewModel

        Public ReadOnly Property PossibleValues As New ObservableCollection(Of MultiComboBoxItem)

        ''' <summary>A copy of the possible values, safe to read while the list itself changes.</summary>
        Protected ReadOnly Property ConstantPossibleValues As List(Of MultiComboBoxItem)
            Get
                Return PossibleValues.ToList()
            End Get
        End Property

        ''' <summary>The ticked values, as the filter takes them.</summary>
        Protected MustOverride ReadOnly Property SelectedValues As System.Collections.IList

        Public Overrides ReadOnly Property IsActive As Boolean
            Get
                Return SelectedValues.Count > 0
            End Get
        End Property

        Protected Sub New(filter As IFilter)
            MyBase.New(filter)
        End Sub

        Protected Sub PossibleValuesPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If e.PropertyName <> NameOf(MultiComboBoxItem.IsSelected) Then Return
            RaiseSelectedValuesChanged()
            NotifyPropertyChanged(NameOf(IsActive))
        End Sub

        Public Overrides Function GetActiveFilter() As IFilter
            If Not IsActive Then Return Nothing
            Filter.FilteredValues = New FilteredValues(SelectedValues)
            Filter.GetNullValues = GetNullValues
            Return Filter
        End Function

        Public Overrides Sub ResetFilter()
            For Each possibleValue In ConstantPossibleValues
                possibleValue.IsSelected = False
            Next
            NotifyPropertiesChanged(NameOf(PossibleValues), NameOf(IsActive))
        End Sub
    End Class
End Namespace
