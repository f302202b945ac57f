' A results filter with two inclusion checks, one for tree nodes and one for cached stored items.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel

Namespace LibraryV2.UI.Pane.ViewModels.Filters
    Public Interface IResultsFilter

        Function IsIncluded(node As ITreeNode) As Boolean
        Function IsIncluded(cachedItem As ICache(Of IStoredItem)) As Boolean

    End Interface
End Namespace
