' Parses library root settings into distant storage units and, for a concrete LibraryRoot class,
' its remote tombstone databases.
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.ContentRepository.Tombstone

Namespace LibraryV2.Settings
    Public Interface ILibraryRootParser

        Function GetDistantStorageUnits() As IEnumerable(Of IDistantStorageUnit)

        Function GetRemoteTombstoneDatabases(libraryRoot As LibraryRoot) As IEnumerable(Of RemoteTombstoneDatabase)
    End Interface
End Namespace
