' Lets the user narrow content to a range of years. The constructor reads the earliest and latest
' years from the filter's date possible values as bounds. MinInput and MaxInput hold the typed
' text, and each setter parses it into a current year, falling back to the bound when the text is
' cleared, then calls RaiseSelectedValuesChanged and refreshes IsActive. GetActiveFilter turns the
' current years into a range covering whole years and writes it onto the inherited Filter. Saved
' searches go through SetFilter and GetFilterValues as the raw input strings.
Imports LorviLin.ContentRepository.Tombstone.PossibleValues
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Wpf
Imports System.Windows
Imports System.Windows.Input

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Class DateFilterViewModel : Inherits PowerPoint.Tombstone.Pane.ViewModels.Filters.FilterBaseViewModel : Implements ISettableFilterViewModel
        ''' <summary>
        ''' Years actually used for the range. Each equals its bound while the matching input is
        ''' empty, so an open side covers everything available.
        ''' </summary>
        Private _currentMinYearValue As Integer
        Private _currentMaxYearValue As Integer
        Public ReadOnly Property MinYearValue As String
            Get
                Return _minYearValue.ToString()
            End Get
        End Property
        Public ReadOnly Property MaxYearValue As String
            Get
                Return _maxYearValue.ToString()
            End Get
        End Property
        Public Property MinInput As String
            Get
                Return _minInput
            End Get
            Set(value As String)
                UpdateInputAndValue(value, _minYearValue, _minInput, _currentMinYearValue)
                RaiseSelectedValuesChanged()
                NotifyPropertiesChanged(NameOf(MinInput), NameOf(IsActive))
            End Set
        End Property
        Public Property MaxInput As String
            Get
                Return _maxInput
            End Get
            Set(value As String)
                UpdateInputAndValue(value, _maxYearValue, _maxInput, _currentMaxYearValue)
                RaiseSelectedValuesChanged()
                NotifyPropertiesChanged(NameOf(MaxInput), NameOf(IsActive))
            End Set
        End Property
        ''' <summary>
        ''' Text that does not parse leaves both the input and the year unchanged, so typing "20a"
        ''' after "2010" keeps "2010". Parsed text is stored back in normalized form, so "+2010"
        ''' becomes "2010". The year is used as parsed and is not compared with the bounds.
        ''' </summary>
        Private Sub UpdateInputAndValue(value As String, defaultValue As Integer, ByRef input As String, ByRef currentValue As Integer)
            If String.IsNullOrEmpty(value) Then
                input = ""
                currentValue = defaultValue
            Else
                Dim res As Integer
                If Integer.TryParse(value, res) Then
                    currentValue = res
                    input = res.ToString()
                End If
            End If
        End Sub

        Public Overrides ReadOnly Property IsActive As Boolean
            Get
                ' Activity depends only on the text, so an empty side still contributes its bound
                ' to an active filter.
                Return Not String.IsNullOrEmpty(MinInput) OrElse Not String.IsNullOrEmpty(MaxInput)
            End Get
        End Property

        Public Property ResetMinCommand As ICommand = New ActionCommand(AddressOf ResetMin, False, "ActionCommand")
        Public Property ResetMaxCommand As ICommand = New ActionCommand(AddressOf ResetMax, False, "ActionCommand")

        Friend Sub New(filter As IFilter)
            MyBase.New(filter)
            ' DirectCast throws InvalidCastException unless the filter's possible values are
            ' DatePossibleValues.
            Dim possibleValues = DirectCast(filter.PossibleValues, DatePossibleValues)
            _minYearValue = possibleValues.Minimum.Year
            _maxYearValue = possibleValues.Maximum.Year

            _currentMinYearValue = _minYearValue
            _currentMaxYearValue = _maxYearValue
        End Sub

        Public Overrides Function GetActiveFilter() As ContentRepository.FilteringModel.IFilter
            If Not IsActive Then Return Nothing

            ' With bounds 1998..2022, an empty min and a max of "2015", the range runs from
            ' 1998-01-01 00:00:00 to 2015-12-31 23:59:59.059, because the last argument is
            ' milliseconds.
            Dim minValue = FirstDateTimeOfTheYear(_currentMinYearValue)
            Dim maxValue = LastDateTimeOfTheYear(_currentMaxYearValue)
            ' The same Filter instance is updated in place and returned.
            Filter.FilteredValues = New FilteredValues(New Tuple(Of Date, Date)(minValue, maxValue))
            Filter.GetNullValues = GetNullValues
            Return Filter
        End Function

        Public Overrides Sub ResetFilter()
            ' Clearing goes through the setters, so both the change event and the property
            ' notifications fire once for each side.
            MinInput = ""
            MaxInput = ""
        End Sub

        Private Sub ResetMin()
            MinInput = ""
        End Sub

        Private Sub ResetMax()
            MaxInput = ""
        End Sub

        Public Sub SetFilter(values As LibraryV2.SavedSearches.FilterValues) Implements ISettableFilterViewModel.SetFilter
            ' Saved strings pass through the same parsing as typed text, so unparsable saved text
            ' leaves the current input in place.
            MinInput = values.CurrentMinYear
            MaxInput = values.CurrentMaxYear
        End Sub

        Private Shared Function FirstDateTimeOfTheYear(year As Integer) As Date
            Return New Date(year, 1, 1, 0, 0, 0, 0)
        End Function

        Private Shared Function LastDateTimeOfTheYear(year As Integer) As Date
            Return New Date(year, 12, 31, 23, 59, 59, 59)
        End Function

        Protected Overrides Function GetFilterValues() As LibraryV2.SavedSearches.FilterValues
            Return LibraryV2.SavedSearches.FilterValues.FromMinAndMaxYears(MinInput, MaxInput)
        End Function

        Private _minInput As String
        Private _maxInput As String

        Private ReadOnly _minYearValue As Integer
        Private ReadOnly _maxYearValue As Integer
    End Class
End Namespace
