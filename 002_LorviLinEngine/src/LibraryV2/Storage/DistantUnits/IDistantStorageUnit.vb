' Remote storage unit with a modification date that extracts into a local cached unit given an id,
' cache path and file information.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache

Namespace LibraryV2.Storage.DistantUnits
	Public Interface IDistantStorageUnit
		Inherits IStorageUnit

		ReadOnly Property ModificationDate As Date

		Function ExtractCachedStorageUnit(id As Guid, cachedStorageUnitPath As String, distantFileInformation As DistantFileInformation) As ICachedStorageUnit

	End Interface
End Namespace
