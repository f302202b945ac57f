' Exposes a CanSuggest flag and an event raised when it is refreshed.
Option Strict On
Option Explicit On

Namespace LibraryV2.Suggestions
    Public Interface ISuggestionsLibrary
        ReadOnly Property CanSuggest As Boolean

        Event CanSuggestRefreshed As EventHandler
    End Interface
End Namespace
