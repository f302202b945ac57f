' Combines several results filters so that a tree node or a cached item passes only when every
' inner filter includes it.
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.UI.Tree.ViewModel

Namespace LibraryV2.UI.Pane.ViewModels.Filters
    Public Class CompositeFilter : Implements IResultsFilter
        Private ReadOnly _filters As List(Of IResultsFilter)

        ''' <summary>
        ''' The list is kept by reference, so filters the caller adds to or removes from it later
        ''' also change what this filter checks.
        ''' </summary>
        Public Sub New(filters As List(Of IResultsFilter))
            _filters = filters
        End Sub

        Public Function IsIncluded(node As ITreeNode) As Boolean Implements IResultsFilter.IsIncluded
            ' All returns True for an empty list, so a composite with no filters includes
            ' everything.
            Return _filters.All(Function(filter) filter.IsIncluded(node))
        End Function

        Public Function IsIncluded(cachedItem As ICache(Of IStoredItem)) As Boolean Implements IResultsFilter.IsIncluded
            Return _filters.All(Function(filter) filter.IsIncluded(cachedItem))
        End Function
    End Class
End Namespace
