' Defines the view models behind a pane's filter controls: a multi-choice list of text values, a
' year-range slider over dates, a numeric range slider and a yes/no multi-choice. The multi-choice
' models build MultiComboBoxItem entries, subscribe each one to PossibleValuesPropertyChanged and
' report the picked items through SelectedValues. The slider models start their current bounds at
' the full range and raise selection and IsActive notifications when a bound changes. Their
' GetActiveFilter writes the chosen range into the shared Filter only when the range is narrowed.
' The text filter can refresh its choices later: the new list is built on the calling thread, then
' compared and applied through the main-thread dispatcher.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.ContentRepository
Imports LorviLin.ContentRepository.FilteringModel
Imports LorviLin.ContentRepository.Tombstone.PossibleValues
Imports LorviLin.Engine.LibraryV2.SavedSearches
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.UI.WPF

Namespace PowerPoint.Tombstone.Pane.ViewModels.Filters
    Public Class TombstoneConstrainedTextFilterViewModel
        Inherits MultiChoiceBaseViewModel
        Implements IUpdatableFilterViewModel

        Friend Sub New(filter As IFilter)
            MyBase.New(filter)
            ' Visibility is set only for the field named "Database", which is shown only when it
            ' offers more than one value; other fields keep the base visibility.
            If filter.Field.Name = "Database" Then
                IsVisible = CType(filter.PossibleValues, ConstrainedTextPossibleValues).Values.Count > 1
            End If
            ' The values arrive with blank entries removed and already sorted, so the initial list
            ' needs no further sorting.
            For Each possibleValue In GetPossibleValuesString(filter)
                Add(possibleValue)
            Next possibleValue
        End Sub

        Public Sub UpdatePossibleValues(aFilter As IFilter) Implements IUpdatableFilterViewModel.UpdatePossibleValues
            ' ToList runs the query now, so the queued work below uses a fixed snapshot of the new
            ' values.
            Dim newListOfStrings = GetPossibleValuesString(aFilter).ToList
            ' Both diffs and all collection changes run on the main thread, and this call does not
            ' wait for them to finish.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(Sub()
                                                                 ' Both diffs are taken against the current list
                                                                 ' before anything changes, so removals cannot affect
                                                                 ' which strings count as new.
                                                                 Dim stringsToRemove = GetValuesToRemove(newListOfStrings)
                                                                 Dim stringsToAdd = GetStringsToAdd(newListOfStrings)
                                                                 UpdatePossibleValues(stringsToRemove, stringsToAdd)
                                                             End Sub).FireAndForget(Nothing)
        End Sub

        ''' <summary>
        ''' Additions are appended at the end, so the list is re-sorted last. Example: items A and
        ''' C, new list B and C, with A unselected: A is removed and B added, giving C, B, which
        ''' sorting turns into B, C.
        ''' </summary>
        Public Sub UpdatePossibleValues(valuesToRemove As List(Of MultiComboBoxItem), stringsToAdd As List(Of String))
            For Each valueToRemove As MultiComboBoxItem In valuesToRemove
                Remove(valueToRemove)
            Next valueToRemove
            For Each possibleValue As String In stringsToAdd
                Add(possibleValue)
            Next possibleValue
            PossibleValues.SortBy(Function(possibleValue) possibleValue.Text)
        End Sub

        Public Function GetStringsToAdd(newListOfPossibleStrings As List(Of String)) As List(Of String)
            ' The match is by exact text, so a string that already has an item is not added a
            ' second time.
            Return newListOfPossibleStrings.Where(Function(text) (Not ConstantPossibleValues.Any(Function(item) item.Text = text))).ToList
        End Function

        Public Function GetValuesToRemove(newListOfPossibleStrings As List(Of String)) As List(Of MultiComboBoxItem)
            ' Selected items are kept even when they are no longer offered, so a refresh does not
            ' silently drop the user's choice.
            Return ConstantPossibleValues.OfType(Of MultiComboBoxItem)().Where(Function(item) (Not item.IsSelected) AndAlso (Not newListOfPossibleStrings.Contains(item.Text))).ToList()
        End Function

        Private Sub Remove(multiComboBoxItem As MultiComboBoxItem)
            ' The handler is detached so a removed item no longer reports changes to this view
            ' model.
            RemoveHandler multiComboBoxItem.PropertyChanged, AddressOf PossibleValuesPropertyChanged
            PossibleValues.Remove(multiComboBoxItem)
        End Sub

        Private Sub Add(value As String)
            Dim availableValue = New MultiComboBoxItem With {.Text = value}
            ' Every item added here is subscribed, so ticking it reaches
            ' PossibleValuesPropertyChanged.
            AddHandler availableValue.PropertyChanged, AddressOf PossibleValuesPropertyChanged
            PossibleValues.Add(availableValue)
        End Sub

        Private Shared Function GetPossibleValuesString(filter As IFilter) As IOrderedEnumerable(Of String)
            ' A Nothing filter gives an empty list, and blank or whitespace-only values are
            ' dropped before sorting with the default string order.
            Dim possibleValues As IList(Of String) = If(filter Is Nothing, New List(Of String), CType(filter.PossibleValues, ConstrainedTextPossibleValues).Values)
            Return possibleValues.Where(Function(possibleValue) (Not String.IsNullOrWhiteSpace(possibleValue))).OrderBy(Function(possibleValue) possibleValue)
        End Function

        Protected Overrides Function GetFilterValues() As FilterValues
            Throw New NotSupportedException
        End Function

        Protected Overrides ReadOnly Property SelectedValues As System.Collections.IList
            Get
                ' Returns the texts of the ticked items, which is how this filter reports its
                ' selection.
                Return ConstantPossibleValues.OfType(Of MultiComboBoxItem)().Where(Function(selectableItem) selectableItem.IsSelected).[Select](Function(selectableItem) selectableItem.Text).ToList()
            End Get
        End Property
    End Class

    Public Class SliderDateFilterViewModel
        Inherits FilterBaseViewModel

        Public ReadOnly Property IsEnabled As Boolean

        Public Property MinDate As Integer

        Public Property MaxDate As Integer

        Public Property CurrentMinYear As Integer
            Get
                Return _currentMinYear
            End Get
            Set(value As Integer)
                ' Returning on an unchanged value avoids raising selection and IsActive
                ' notifications when the slider sets the same year again.
                If _currentMinYear = value Then
                    Return
                Else
                    _currentMinYear = value
                End If

                RaiseSelectedValuesChanged()
                NotifyPropertyChanged(NameOf(IsActive))
            End Set
        End Property
        Private _currentMinYear As Integer

        Public Property CurrentMaxYear As Integer
            Get
                Return _currentMaxYear
            End Get
            Set(value As Integer)
                If _currentMaxYear = value Then
                    Return
                Else
                    _currentMaxYear = value
                End If

                RaiseSelectedValuesChanged()
                NotifyPropertyChanged(NameOf(IsActive))
            End Set
        End Property
        Private _currentMaxYear As Integer

        Public Overrides ReadOnly Property IsActive As Boolean
            Get
                ' Active only when both years are positive and at least one bound is inside the
                ' full range. Example: full range 2010 to 2020 with current 2012 to 2020 is
                ' active, while 2010 to 2020 is not.
                Return CurrentMinYear > 0 AndAlso CurrentMaxYear > 0 AndAlso (CurrentMinYear > MinDate OrElse CurrentMaxYear < MaxDate)
            End Get
        End Property

        Friend Sub New(filter As IFilter)
            MyBase.New(filter)
            ' Only the years of the minimum and maximum dates are kept, so the slider moves in
            ' whole years.
            Dim dateValues = CType(filter.PossibleValues, DatePossibleValues)
            MinDate = dateValues.Minimum.Year
            MaxDate = dateValues.Maximum.Year
            _currentMinYear = MinDate
            _currentMaxYear = MaxDate
            ' When both dates fall in the same year there is nothing to narrow, so the slider is
            ' disabled.
            _IsEnabled = MinDate <> MaxDate
        End Sub

        Public Overrides Function GetActiveFilter() As IFilter
            ' Nothing means the full range is selected and this filter adds no condition.
            If Not IsActive Then Return Nothing

            ' Whole years are widened to cover everything from the first moment of the lower year
            ' to the last second of the upper year.
            Dim minimumDate = FirstDateTimeOfTheYear(CurrentMinYear)
            Dim maximumDate = LastDateTimeOfTheYear(CurrentMaxYear)
            ' The shared Filter instance is modified rather than a new one being built, so each
            ' call overwrites the previous range.
            Filter.FilteredValues = New FilteredValues(New Tuple(Of DateTime, DateTime)(minimumDate, maximumDate))
            Filter.GetNullValues = GetNullValues

            Return Filter
        End Function

        Private Shared Function FirstDateTimeOfTheYear(year As Integer) As DateTime
            Return New DateTime(year, 1, 1, 0, 0, 0, 0)
        End Function

        Private Shared Function LastDateTimeOfTheYear(year As Integer) As DateTime
            Return New DateTime(year, 12, 31, 23, 59, 59, 59)
        End Function

        Public Overrides Sub ResetFilter()
            ' The backing fields are written directly to skip RaiseSelectedValuesChanged, and the
            ' bindings are then told of the new values.
            _currentMinYear = MinDate
            _currentMaxYear = MaxDate
            NotifyPropertiesChanged(NameOf(IsActive), NameOf(CurrentMinYear), NameOf(CurrentMaxYear))
        End Sub

        Protected Overrides Function GetFilterValues() As FilterValues
            Throw New NotSupportedException
        End Function
    End Class

    Public Class SliderDoubleFilterViewModel
        Inherits FilterBaseViewModel

        Public Property MinValue As Double

        Public Property MaxValue As Double

        Public Property IsEnabled As Boolean

        Public Property CurrentMinValue As Double
            Get
                Return _currentMinValue
            End Get
            Set(value As Double)
                If _currentMinValue = value Then Return
                _currentMinValue = value
                RaiseSelectedValuesChanged()
                NotifyPropertyChanged(NameOf(IsActive))
            End Set
        End Property
        Private _currentMinValue As Double

        Public Property CurrentMaxValue As Double
            Get
                Return _currentMaxValue
            End Get
            Set(value As Double)
                If _currentMaxValue = value Then Return
                _currentMaxValue = value
                RaiseSelectedValuesChanged()
                NotifyPropertyChanged(NameOf(IsActive))
            End Set
        End Property
        Private _currentMaxValue As Double

        Public Overrides ReadOnly Property IsActive As Boolean
            Get
                ' Exact comparison with no tolerance, so any move of either bound away from the
                ' rounded limits makes the filter active.
                Return CurrentMinValue > MinValue OrElse MaxValue > CurrentMaxValue
            End Get
        End Property

        Friend Sub New(filter As IFilter)
            MyBase.New(filter)
            Dim doublePossibleValues = CType(filter.PossibleValues, DoublePossibleValues)

            ' The limits are rounded outward to a power of ten, so the slider ends are round
            ' numbers that contain every value.
            Dim minAndMax = ComputeMinimumAndMaximum(doublePossibleValues)
            MinValue = minAndMax.Item1
            MaxValue = minAndMax.Item2

            _currentMinValue = MinValue
            _currentMaxValue = MaxValue
            ' Limits that differ by less than 0.0000001 are treated as one value, which disables
            ' the slider.
            IsEnabled = Not DoubleHelper.AreEqualWithinTolerance(MinValue, MaxValue, 0.0000001)
        End Sub

        Public Overrides Function GetActiveFilter() As IFilter
            If Not IsActive Then Return Nothing

            Filter.FilteredValues = New FilteredValues(New Tuple(Of Double, Double)(CurrentMinValue, CurrentMaxValue))
            Filter.GetNullValues = GetNullValues

            Return Filter
        End Function

        Public Overrides Sub ResetFilter()
            _currentMinValue = MinValue
            _currentMaxValue = MaxValue
            NotifyPropertiesChanged(NameOf(IsActive), NameOf(CurrentMinValue), NameOf(CurrentMaxValue))
        End Sub

        Protected Overrides Function GetFilterValues() As FilterValues
            Throw New NotSupportedException
        End Function

        Public Shared Function ComputeMinimumAndMaximum(possibleValues As DoublePossibleValues) As (Double, Double)
            Dim minimum = possibleValues.Minimum
            Dim maximum = possibleValues.Maximum
            ' Equal limits are returned unchanged, which also keeps a zero width out of Log10 in
            ' ComputeDelta.
            If minimum = maximum Then Return (minimum, maximum)

            ' Example: 12 and 87 give a delta of 100, so Floor(0.12) times 100 is 0 and
            ' Ceiling(0.87) times 100 is 100, giving 0 to 100. For -3 and 47, the delta is 100,
            ' giving -100 to 100.
            Dim delta = ComputeDelta(minimum, maximum)
            minimum = Math.Floor(minimum / delta) * delta
            maximum = Math.Ceiling(maximum / delta) * delta
            Return (minimum, maximum)
        End Function

        Private Shared Function ComputeDelta(min As Double, max As Double) As Double
            ' When both limits have the same sign, the width of the range sets the step. A zero
            ' limit or a range that crosses zero uses the larger absolute limit instead.
            If (min * max) > 0 Then
                Return Math.Pow(10, Math.Ceiling(Math.Log10(max - min)))
            Else
                Return Math.Pow(10, Math.Ceiling(Math.Log10(Math.Max(Math.Abs(min), Math.Abs(max)))))
            End If
        End Function
    End Class

    Public Class BooleanFilterViewModel
        Inherits MultiChoiceBaseViewModel

        Friend Sub New(filter As IFilter)
            MyBase.New(filter)
            ' The Yes choice is added first and No second, and both items are subscribed the same
            ' way as the text filter's items.
            InitializeChoiceList()
        End Sub

        Private Sub InitializeChoiceList()
            Dim yesChoice = New MultiComboBoxItem With {.Text = Messages.PowerPoint.Tombstone.Yes}
            AddHandler yesChoice.PropertyChanged, AddressOf PossibleValuesPropertyChanged
            PossibleValues.Add(yesChoice)

            Dim noChoice = New MultiComboBoxItem With {.Text = Messages.PowerPoint.Tombstone.No}
            AddHandler noChoice.PropertyChanged, AddressOf PossibleValuesPropertyChanged
            PossibleValues.Add(noChoice)
        End Sub

        Protected Overrides Function GetFilterValues() As FilterValues
            ' The filter values are the localized texts of the ticked choices.
            Return FilterValues.FromSelectedValues(PossibleValues.Where(Function(possibleValue) possibleValue.IsSelected).Select(Function(possibleValue) possibleValue.Text).ToList())
        End Function

        Protected Overrides ReadOnly Property SelectedValues As System.Collections.IList
            Get
                ' Each ticked item becomes a Boolean: True when its text is the Yes message and
                ' False otherwise, so ticking both gives True and False.
                Return ConstantPossibleValues.OfType(Of MultiComboBoxItem)().Where(Function(selectableItem) selectableItem.IsSelected).[Select](Function(selectableItem) selectableItem.Text = Messages.PowerPoint.Tombstone.Yes).ToList()
            End Get
        End Property
    End Class
End Namespace
