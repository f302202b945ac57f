' Tracks a cached item's insertion, with search state, unchecked-filter state and view size held
' as settable context.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Tracking
    Public Interface ILibraryInsertionTracking

        Property SearchIsActive As Boolean
        Property AtLeastOneFilterUnchecked As Boolean
        Property ViewSize As Integer
        Sub TrackInsertion(cache As ICache(Of IStoredItem))

    End Interface
End Namespace
