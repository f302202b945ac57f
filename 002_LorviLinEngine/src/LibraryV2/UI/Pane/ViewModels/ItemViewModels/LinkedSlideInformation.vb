' Wraps a cached slide deck to give a linked slide's source its local last-modified time and a
' readable path.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck

Namespace LibraryV2.UI.Pane.ViewModels.ItemViewModels
    Public Class LinkedSlideInformation

        Private ReadOnly _cachedItem As ICache(Of IStoredSlideDeck)

        Public Sub New(cachedItem As ICache(Of IStoredSlideDeck))
            _cachedItem = cachedItem
        End Sub

        Public ReadOnly Property LastUpdated As Date
            Get
                Return _cachedItem.StoredItem.LastModificationDate.ToLocalTime
            End Get
        End Property

        Public ReadOnly Property CachedItem As ICache(Of IStoredSlideDeck)
            Get
                Return _cachedItem
            End Get
        End Property

        Public ReadOnly Property DisplayPath As String
            Get
                Return GetDisplayPath(_cachedItem.CachedStorageUnit.DistantPath, _cachedItem.StoredItem.Name)
            End Get
        End Property

        Private Shared Function GetDisplayPath(path As StructuredPath, name As String) As String
            ' The file extension is dropped and any stored item name is appended. For example,
            ' parent A, file B.x and name C combine to A, B, C. A null or empty name leaves the
            ' path ending at B.
            Dim displayPath = path.Parent.Combine(path.FileNameWithoutExtension)
            If Not String.IsNullOrEmpty(name) Then displayPath = displayPath.Combine(name)
            Return displayPath.PathAsString
        End Function
    End Class
End Namespace
