' A cache change set: a list of cached units to remove, and a dictionary mapping each distant unit
' to add to its library root.
Option Strict On
Option Explicit On

Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Storage.Synchronization
    Friend Interface ICacheChanges

        ReadOnly Property UnitsToRemove As List(Of ICachedStorageUnit)

        ReadOnly Property UnitsToAdd As Dictionary(Of IDistantStorageUnit, ILibraryRoot)

    End Interface
End Namespace
