' Pairs one library root with the cached storage units grouped under it; both values are fixed
' when the object is constructed.
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.UI.Tree.ViewModel
Friend Class GroupedStorageUnits
    Public ReadOnly Property LibraryRoot As ILibraryRoot
    Public ReadOnly Property CachedStorageUnits As IEnumerable(Of ICachedStorageUnit)

    Public Sub New(libraryRoot As ILibraryRoot, cachedStorageUnits As IEnumerable(Of ICachedStorageUnit))
        Me.LibraryRoot = libraryRoot
        ' The sequence is kept as passed in, so a lazy query would be re-run on each enumeration.
        Me.CachedStorageUnits = cachedStorageUnits
    End Sub
End Class
End Namespace
