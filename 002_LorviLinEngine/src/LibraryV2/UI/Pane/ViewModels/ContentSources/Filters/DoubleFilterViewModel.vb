' Lets the user narrow content to a numeric range. The constructor widens the filter's minimum and
' maximum into rounded whole-number bounds. MinInput and MaxInput hold the typed text, and each
' setter parses it with DelimitedInteger in the current UI culture, then calls
' RaiseSelectedValuesChanged and refreshes IsActive. GetActiveFilter writes the current range onto
' the inherited Filter only while either input holds text. Saved searches store the formatted
' input strings.
Imports LorviLin.ContentRepository.Tombstone.PossibleValues
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Wpf
Imports LorviLin.Common.Extensions.DoubleExtensions
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Input

Namespace LibraryV2.UI.Pane.ViewModels.ContentSources.Filters
    Public Class DoubleFilterViewModel : Inherits PowerPoint.Tombstone.Pane.ViewModels.Filters.FilterBaseViewModel : Implements ISettableFilterViewModel
        ''' <summary>
        ''' Values actually used for the range. Each falls back to its rounded bound when its input
        ''' is cleared.
        ''' </summary>
        Private _currentMinValue As Long
        Private _currentMaxValue As Long
        Public ReadOnly Property MinValue As String
            Get
                ' Bounds are shown with the culture's group separators, for example "12,000" in
                ' en-US.
                Return DelimitedInteger.Create(_minValue, CultureInfo.CurrentUICulture).AsString()
            End Get
        End Property
        Public ReadOnly Property MaxValue As String
            Get
                Return DelimitedInteger.Create(_maxValue, CultureInfo.CurrentUICulture).AsString()
            End Get
        End Property
        Public Property MinInput As String
            Get
                Return _minInput
            End Get
            Set(value As String)
                UpdateValueAndInput(value, _minValue, _minInput, _currentMinValue)
                RaiseSelectedValuesChanged()
                NotifyPropertiesChanged(NameOf(MinInput), NameOf(IsActive))
            End Set
        End Property
        Public Property MaxInput As String
            Get
                Return _maxInput
            End Get
            Set(value As String)
                UpdateValueAndInput(value, _maxValue, _maxInput, _currentMaxValue)
                RaiseSelectedValuesChanged()
                NotifyPropertiesChanged(NameOf(MaxInput), NameOf(IsActive))
            End Set
        End Property
        ''' <summary>
        ''' Accepted text is reformatted with separators, so in en-US "12000" becomes "12,000" and
        ''' "1,2,000" becomes "12,000" too. Text that does not parse, such as "12.5", leaves both
        ''' the input and the value unchanged.
        ''' </summary>
        Private Shared Sub UpdateValueAndInput(value As String, defaultValue As Long, ByRef input As String, ByRef currentValue As Long)
            If String.IsNullOrEmpty(value) Then
                input = ""
                currentValue = defaultValue
            Else
                Dim result = DelimitedInteger.TryCreate(value, CultureInfo.CurrentUICulture)
                If result IsNot Nothing Then
                    input = result.Value.AsString()
                    currentValue = result.Value.AsInteger()
                End If
            End If
        End Sub
        Public Overrides ReadOnly Property IsActive As Boolean
            Get
                Return Not String.IsNullOrEmpty(MinInput) OrElse Not String.IsNullOrEmpty(MaxInput)
            End Get
        End Property

        Public Property ResetMinCommand As ICommand = New ActionCommand(AddressOf ResetMin, False, "ActionCommand")
        Public Property ResetMaxCommand As ICommand = New ActionCommand(AddressOf ResetMax, False, "ActionCommand")

        Friend Sub New(filter As IFilter)
            MyBase.New(filter)
            Dim possibleValues = DirectCast(filter.PossibleValues, DoublePossibleValues)
            ' Bounds come from Approximate, so the displayed limits are rounded figures rather
            ' than the exact data extremes.
            Dim approximation = Approximate(possibleValues.Minimum, possibleValues.Maximum)
            _minValue = CLng(approximation.Item1)
            _maxValue = CLng(approximation.Item2)
            _currentMinValue = _minValue
            _currentMaxValue = _maxValue
        End Sub

        Public Overrides Function GetActiveFilter() As ContentRepository.FilteringModel.IFilter
            If Not IsActive Then Return Nothing

            ' The Long values widen to Double here, so the range is always whole numbers.
            Filter.FilteredValues = New FilteredValues(New Tuple(Of Double, Double)(_currentMinValue, _currentMaxValue))
            Filter.GetNullValues = GetNullValues
            Return Filter
        End Function

        Public Overrides Sub ResetFilter()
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
            ' Saved strings take the same parsing path as typed text.
            MinInput = values.CurrentMinValue
            MaxInput = values.CurrentMaxValue
        End Sub

        ''' <summary>
        ''' Picks the rounding direction for each end from the signs of the values. When both are
        ''' positive, the minimum is rounded down and the maximum up. When both are negative, the
        ''' directions are swapped. When the signs differ, both are rounded up. The rounding itself
        ''' is done by DoubleExtensions.
        ''' </summary>
        Public Shared Function Approximate(min As Double, max As Double) As (Double, Double)
            ' Inverted input yields a pair of NaN values rather than a range.
            If min > max Then
                Return (Double.NaN, Double.NaN)
            End If

            ' A single value is returned unrounded.
            If min = max Then
                Return (min, max)
            End If

            If min.HasSameSignAs(max) Then
                If min.IsPositive() Then
                    Return (RoundDown(min), RoundUp(max))
                Else
                    Return (RoundUp(min), RoundDown(max))
                End If
            End If

            Return (RoundUp(min), RoundUp(max))
        End Function

        Private Shared Function RoundUp(value As Double) As Double
            Return value.RoundUpWithTwoLeftmostDigits()
        End Function

        Private Shared Function RoundDown(value As Double) As Double
            Return value.RoundDownWithTwoLeftmostDigits()
        End Function

        Protected Overrides Function GetFilterValues() As LibraryV2.SavedSearches.FilterValues
            ' Stored strings include the group separators of the culture that was active when they
            ' were typed.
            Return LibraryV2.SavedSearches.FilterValues.FromMinAndMaxValues(MinInput, MaxInput)
        End Function

        Private _minInput As String
        Private _maxInput As String

        Private ReadOnly _minValue As Long
        Private ReadOnly _maxValue As Long
    End Class
End Namespace
