' Creates ItemsInserter instances for lists of cached stored items, and gives each one the same
' extra statistics action.
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Pane.ViewModels
Public Class ItemsInserterProvider
    Private ReadOnly _userInsertItemExtraStat As LorviLinActions

    ''' <summary>
    ''' Leaving out the argument makes LorviLinActions.NoTrack the action for every inserter.
    ''' </summary>
    Public Sub New(Optional userInsertItemExtraStat As LorviLinActions = LorviLinActions.NoTrack)
        _userInsertItemExtraStat = userInsertItemExtraStat
    End Sub

    Public Function GetItemInserter(cachedItems As List(Of ICache(Of IStoredItem))) As IItemsInserter
        ' Each call builds a new inserter and hands it the caller's list directly.
        Return New ItemsInserter(cachedItems, _userInsertItemExtraStat)
    End Function
End Class
End Namespace
