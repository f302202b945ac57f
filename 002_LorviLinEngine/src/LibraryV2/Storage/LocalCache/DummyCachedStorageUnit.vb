' Stands in as a cached storage unit for a distant file that has no real content, built from a
' DistantFileInformation record. It keeps the distant path, id and library root and reports
' IsDummy as true. Every content query gets an empty or null answer, except the content file,
' which throws NotSupportedException. Only ModificationDate and LibraryRoot can change after
' construction.
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Extensions

Namespace LibraryV2.Storage.LocalCache
    Friend Class DummyCachedStorageUnit
        Implements ICachedStorageUnit

        Public ReadOnly Property DistantPath As StructuredPath Implements IStorageUnit.DistantPath
        Public ReadOnly Property Name As String Implements IStorageUnit.Name
        Public Property ModificationDate As Date Implements ICachedStorageUnit.ModificationDate
        Public ReadOnly Property IsDummy As Boolean Implements IStorageUnit.IsDummy
        Public ReadOnly Property IsHidden As Boolean Implements ICachedStorageUnit.IsHidden
        Public ReadOnly Property Id As Guid Implements ICachedStorageUnit.Id
        Public ReadOnly Property NameWithoutExtension As String Implements ICachedStorageUnit.NameWithoutExtension
        Public Property LibraryRoot As LibraryRoots.ILibraryRoot Implements ICachedStorageUnit.LibraryRoot
        Public ReadOnly Property LocalFolder As IO.DirectoryInfo Implements ICachedStorageUnit.LocalFolder
        Public ReadOnly Property ParentFolderPath As StructuredPath Implements ICachedStorageUnit.ParentFolderPath
        Public ReadOnly Property CachedItems As IEnumerable(Of ICache(Of IStoredItem)) Implements ICachedStorageUnit.CachedItems
        Public ReadOnly Property LastEditor As String Implements ICachedStorageUnit.LastEditor

        ''' <summary>
        ''' Most members are fixed here. The name is always the dummy name and the date starts as
        ''' Nothing, which for Date is DateTime.MinValue. Local folder, parent path, name without
        ''' extension and last editor stay Nothing, so callers must not dereference them.
        ''' </summary>
        Public Sub New(distantFileInformation As DistantFileInformation, id As Guid)
            DistantPath = distantFileInformation.StructuredPath
            Name = DummyDistantStorageUnit.DummyName
            ModificationDate = Nothing
            IsDummy = True
            IsHidden = False
            Me.Id = id
            NameWithoutExtension = Nothing
            ParentFolderPath = Nothing
            LocalFolder = Nothing
            ' An empty list rather than Nothing, so enumerating CachedItems on a dummy yields no
            ' items instead of failing.
            CachedItems = New List(Of ICache(Of IStoredItem))
            LastEditor = Nothing

            ' The library root is rebuilt from the stored unexpanded path as a relative path, with
            ' an empty first argument; a record with no root path passes Nothing through.
            LibraryRoot = LorviLin.Engine.LibraryV2.LibraryRoots.LibraryRootFactory.Build(String.Empty, distantFileInformation.LibraryRootUnexpandedPath, Common.SharePoint.DocumentLibrary.PathType.Relative)
        End Sub

        Public Sub Update(newModificationDate As DateTime) Implements ICachedStorageUnit.Update
            ModificationDate = newModificationDate
        End Sub

        Public Function GetContentFile() As IO.FileInfo Implements ICachedStorageUnit.GetContentFile
            ' A dummy has no content file, so callers must check IsDummy before asking for one.
            Throw New NotSupportedException()
        End Function

        Public Function GetStoredItems() As List(Of IStoredItem) Implements ICachedStorageUnit.GetStoredItems
            Return New List(Of IStoredItem)
        End Function

        Public Function GetStoredItem(storedItemId As String) As IStoredItem Implements ICachedStorageUnit.GetStoredItem
            Return Nothing
        End Function

        Public Function HasMultipleContentFiles() As Boolean Implements ICachedStorageUnit.HasMultipleContentFiles
            Return False
        End Function
    End Class
End Namespace
