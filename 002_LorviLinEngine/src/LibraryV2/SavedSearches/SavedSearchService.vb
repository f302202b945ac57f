' Passes saved searches between callers and an ISavedSearchesRepository for listing, saving,
' renaming and deleting. Because SavedSearch is read-only, renaming builds a replacement that
' keeps the Id and sends it to the repository as an update, and saving also tracks a usage stat.
Imports System.Collections.Generic

Imports LorviLin.Engine.Config.LocalSettings.ContentSources
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.SavedSearches
    Public Class SavedSearchService
        Private ReadOnly _repository As ISavedSearchesRepository

        Public Sub New(repository As ISavedSearchesRepository)
            _repository = repository
        End Sub

        Public Function RenameSavedSearch(savedSearch As SavedSearch, newName As String) As SavedSearch
            ' Only the name changes here, and the caller's own object is left as it was, so
            ' callers must use the returned instance.
            savedSearch = New SavedSearch(savedSearch.Id, newName, savedSearch.ContentSourceUrl, savedSearch.CreationDate, savedSearch.SearchedText, savedSearch.Filters)
            _repository.UpdateSearch(savedSearch)

            Return savedSearch
        End Function

        Public Function GetSavedSearchesNames() As IEnumerable(Of String)
            Return _repository.GetAllSavedSearches().Select(Function(s) s.Name).ToList()
        End Function

        Public Sub Delete(id As Guid)
            _repository.DeleteSearch(id)
        End Sub

        Public Sub SaveSearch(savedSearch As SavedSearch)
            _repository.SaveSearch(savedSearch)
            ' The stat is recorded only after the repository save returns, so a save that throws
            ' records nothing.
            StatsTracker.TrackSingleAction(LorviLinActions.DynamicLibrarySaveSearch)
        End Sub

        Public Function GetAllSavedSearches() As IEnumerable(Of SavedSearch)
            Return _repository.GetAllSavedSearches()
        End Function
    End Class
End Namespace
