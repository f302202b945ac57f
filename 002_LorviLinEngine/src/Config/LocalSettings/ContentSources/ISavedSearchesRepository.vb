' Storage contract for saved searches: list every one, save, update, or delete one by its Guid.
Namespace Config.LocalSettings.ContentSources
    Public Interface ISavedSearchesRepository

        Function GetAllSavedSearches() As IEnumerable(Of LorviLin.Engine.LibraryV2.SavedSearches.SavedSearch)

        Sub UpdateSearch(search As LorviLin.Engine.LibraryV2.SavedSearches.SavedSearch)

        Sub DeleteSearch(id As Guid)

        Sub SaveSearch(search As LorviLin.Engine.LibraryV2.SavedSearches.SavedSearch)

    End Interface
End Namespace
