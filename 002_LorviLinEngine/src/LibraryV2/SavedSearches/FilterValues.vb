' Holds the values of one saved filter as strings in one of three shapes: a year range, a value
' range, or a list of selected values. Each shared factory fills only its own slot and leaves the
' other members as Nothing, so the shape can be told by which members are set.
Namespace LibraryV2.SavedSearches
    Public Structure FilterValues
        Public ReadOnly Property CurrentMinYear As String
        Public ReadOnly Property CurrentMaxYear As String
        Public ReadOnly Property CurrentMinValue As String
        Public ReadOnly Property CurrentMaxValue As String
        ''' <summary>
        ''' The list passed in is kept as the same reference, so later changes made by the caller to
        ''' that list also show through here.
        ''' </summary>
        Public ReadOnly Property SelectedValues As List(Of String)

        Public Sub New(currentMinYear As String, currentMaxYear As String, currentMinValue As String, currentMaxValue As String, selectedValues As List(Of String))
            Me.CurrentMinYear = currentMinYear
            Me.CurrentMaxYear = currentMaxYear
            Me.CurrentMinValue = currentMinValue
            Me.CurrentMaxValue = currentMaxValue
            Me.SelectedValues = selectedValues
        End Sub

        Public Shared Function FromSelectedValues(values As List(Of String)) As FilterValues
            Dim filterValue As New FilterValues(Nothing, Nothing, Nothing, Nothing, values)

            Return filterValue
        End Function

        Public Shared Function FromMinAndMaxValues(min As String, max As String) As FilterValues
            Dim filterValue As New FilterValues(Nothing, Nothing, min, max, Nothing)

            Return filterValue
        End Function

        Public Shared Function FromMinAndMaxYears(min As String, max As String) As FilterValues
            Dim filterValue As New FilterValues(min, max, Nothing, Nothing, Nothing)

            Return filterValue
        End Function
    End Structure
End Namespace
