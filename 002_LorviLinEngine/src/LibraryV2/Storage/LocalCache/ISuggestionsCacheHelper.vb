' A single query that returns cache entries typed for stored suggestion slide decks.
Option Strict On
Option Explicit On

Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.Storage.LocalCache
    Public Interface ISuggestionsCacheHelper
        Function GetAllSuggestions() As IEnumerable(Of ICache(Of IStoredSuggestionSlideDeck))
    End Interface
End Namespace
