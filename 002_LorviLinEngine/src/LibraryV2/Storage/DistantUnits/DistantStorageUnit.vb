' Defines the abstract base for distant storage units. It keeps a name, distant path, dummy flag
' and modification date, all fixed by the subclass constructor. Turning the unit into a cached
' unit is handed to an injected extractor.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.DistantUnits
Friend MustInherit Class DistantStorageUnit
    Implements IDistantStorageUnit

    Private ReadOnly _distantStorageUnitExtractor As DistantStorageUnitExtractor

    Protected Sub New(extractor As DistantStorageUnitExtractor,
                      name As String,
                      distantPath As StructuredPath,
                      isDummy As Boolean,
                      modificationDate As date)
        _distantStorageUnitExtractor = extractor
        Me.Name = name
        Me.DistantPath = distantPath
        Me.IsDummy = isDummy
        Me.ModificationDate = modificationDate
    End Sub

    ''' <summary>
    ''' The extractor first writes the unit's content to cachedStorageUnitPath. It then builds the
    ''' cached unit from that same path, so the build depends on the extraction step having run
    ''' first. Both calls share one path.
    ''' </summary>
    Public Function ExtractCachedStorageUnit(id As Guid, cachedStorageUnitPath As String, distantFileInformation As DistantFileInformation) As ICachedStorageUnit Implements IDistantStorageUnit.ExtractCachedStorageUnit
        _distantStorageUnitExtractor.TryExtractTo(cachedStorageUnitPath)
        Return _distantStorageUnitExtractor.BuildCachedStorageUnit(cachedStorageUnitPath, distantFileInformation)
    End Function

    Public ReadOnly Property Name As String Implements IStorageUnit.Name

    Public ReadOnly Property DistantPath As StructuredPath Implements IStorageUnit.DistantPath
    Public ReadOnly Property IsDummy As Boolean Implements IStorageUnit.IsDummy
    Public ReadOnly Property ModificationDate As date Implements IDistantStorageUnit.ModificationDate
End Class
End Namespace
