Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Tracking
    ''' <summary>
    ''' Records the library pane's state with each insertion: a search under way, a filter
    ''' unchecked, and the items' view size (-2 to 2). The pane's view models set that state on the
    ''' one shared instance.
    ''' </summary>
    Public Class LibraryInsertionTracking
        Implements ILibraryInsertionTracking

        Public Property SearchIsActive As Boolean Implements ILibraryInsertionTracking.SearchIsActive
        Public Property AtLeastOneFilterUnchecked As Boolean Implements ILibraryInsertionTracking.AtLeastOneFilterUnchecked
        Public Property ViewSize As Integer Implements ILibraryInsertionTracking.ViewSize

        Public Sub TrackInsertion(cache As ICache(Of IStoredItem)) Implements ILibraryInsertionTracking.TrackInsertion
            If SearchIsActive Then StatsTracker.TrackSingleAction(LorviLinActions.LibItemInsertedWithTextSearchOn, New CachedItemMetadata(cache))
            If AtLeastOneFilterUnchecked Then StatsTracker.TrackSingleAction(LorviLinActions.LibItemInsertedWithFilterToggleOn, New CachedItemMetadata(cache))
            StatsTracker.TrackSingleAction(CType(LorviLinActions.LibItemInsertedWithViewSizeZero + ViewSize, LorviLinActions), New CachedItemMetadata(cache))
        End Sub
    End Class
End Namespace
