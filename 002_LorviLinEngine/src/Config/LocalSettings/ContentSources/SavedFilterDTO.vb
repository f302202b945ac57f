' Serializable form of SavedFilter: a name plus its filter values. Conversion in each direction
' goes through FilterValuesDTO.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.SavedSearches

Namespace Config.LocalSettings.ContentSources
    <Serializable>
    <SerializedIn("UserSettings")>
    Public Class SavedFilterDTO

        Public Property Name As String
        Public Property Value As FilterValuesDTO

        Public Function ToDomain() As SavedFilter
            Return New SavedFilter(Name, Value.ToDomain())
        End Function

        Public Shared Function From(savedFilter As SavedFilter) As SavedFilterDTO
            Return New SavedFilterDTO With {
                .Name = savedFilter.Name,
                .Value = FilterValuesDTO.From(savedFilter.Value)
            }
        End Function
    End Class
End Namespace
