Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.SavedSearches

Namespace Config.LocalSettings.ContentSources

    <Serializable>
    <SerializedIn("UserSettings", Method.AutomaticSerialization)>
    Public Class SavedSearchDTO

        Public Property Name As String
        Public Property ContentSourceUrl As String
        Public Property CreationDate As DateTime
        Public Property SearchedText As String
        Public Property Filters As List(Of SavedFilterDTO)

        Public Function ToDomain(id As Guid) As SavedSearch
            Return New SavedSearch(
                id,
                Name,
                ContentSourceUrl,
                CreationDate,
                SearchedText,
                Filters.Select(Function(d) d.ToDomain()).ToList()
                )
        End Function

        ''' <summary>
        ''' Filters is mapped into a new list, so adding or removing entries in the DTO list leaves
        ''' the domain object's list unchanged.
        ''' </summary>
        Public Shared Function From(savedSearch As SavedSearch) As SavedSearchDTO
            Dim savedSearchDTO As New SavedSearchDTO() With
            {
                .Name = savedSearch.Name,
                .ContentSourceUrl = savedSearch.ContentSourceUrl,
                .CreationDate = savedSearch.CreationDate,
                .SearchedText = savedSearch.SearchedText,
                .Filters = savedSearch.Filters.Select(Function(f) SavedFilterDTO.From(f)).ToList()
            }

            Return savedSearchDTO
        End Function

    End Class

End Namespace
