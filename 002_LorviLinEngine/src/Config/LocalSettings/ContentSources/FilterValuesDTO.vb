Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.SavedSearches

Namespace Config.LocalSettings.ContentSources
    <Serializable>
    <SerializedIn("UserSettings")>
    Public Structure FilterValuesDTO
        Public Property CurrentMinYear As String
        Public Property CurrentMaxYear As String
        Public Property CurrentMinValue As String
        Public Property CurrentMaxValue As String
        ''' <summary>
        ''' The list reference is handed over as is in both directions.
        ''' </summary>
        Public Property SelectedValues As List(Of String)

        Public Function ToDomain() As FilterValues
            Dim filterValues = New FilterValues(CurrentMinYear, CurrentMaxYear, CurrentMinValue, CurrentMaxValue, SelectedValues)
            Return filterValues
        End Function

        Public Shared Function From(filterValues As FilterValues) As FilterValuesDTO
            Return New FilterValuesDTO With {
                .CurrentMinYear = filterValues.CurrentMinYear,
                .CurrentMaxYear = filterValues.CurrentMaxYear,
                .CurrentMinValue = filterValues.CurrentMinValue,
                .CurrentMaxValue = filterValues.CurrentMaxValue,
                .SelectedValues = filterValues.SelectedValues
            }
        End Function

    End Structure
End Namespace
