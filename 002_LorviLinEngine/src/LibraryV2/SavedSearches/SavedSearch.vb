' Describes one saved search: its Id, name, source URL, creation date, searched text and filters,
' all read-only after construction. Changing any field means building a new instance that reuses
' the same Id, as the rename in SavedSearchService does.
Imports System.Collections.Generic

Namespace LibraryV2.SavedSearches
    Public Class SavedSearch
        Public ReadOnly Property Id As Guid
        Public ReadOnly Property Name As String
        Public ReadOnly Property ContentSourceUrl As String
        Public ReadOnly Property CreationDate As Date
        Public ReadOnly Property SearchedText As String
        Public ReadOnly Property Filters As List(Of SavedFilter)

        Public Sub New(id As Guid, name As String, contentSourceUrl As String, creationDate As Date, searchedText As String, filters As List(Of SavedFilter))
            Me.Id = id
            Me.Name = name
            Me.ContentSourceUrl = contentSourceUrl
            Me.CreationDate = creationDate
            Me.SearchedText = searchedText
            Me.Filters = filters
        End Sub

        ''' <summary>
        ''' A fresh Guid is generated here, so two calls with identical arguments still give
        ''' searches with different Ids.
        ''' </summary>
        Public Shared Function CreateNew(name As String, contentSourceUrl As String, creationDate As Date, searchedText As String, filters As List(Of SavedFilter)) As SavedSearch
            Return New SavedSearch(Guid.NewGuid(), name, contentSourceUrl, creationDate, searchedText, filters)
        End Function
    End Class
End Namespace
