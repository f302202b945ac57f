' Stands in for a distant storage unit while it is being synchronized, holding only identifying
' data. Name, distant path and library root are set at construction; the other settable properties
' keep their type's default values until assigned. IsDummy is always False. Every method that
' would read cached content or update the unit throws NotSupportedException, so callers can use
' this object only for its properties, never for files or stored items.
Imports System.IO
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Cached storage unit for distant unit in synchronization
    ''' </summary>
    Friend Class CachedStorageUnitBeingSynchronized

        Implements ICachedStorageUnit

        ''' <inheritdoc/>
        Public ReadOnly Property Name As String Implements ICachedStorageUnit.Name

        ''' <inheritdoc/>
        Public ReadOnly Property DistantPath As StructuredPath Implements ICachedStorageUnit.DistantPath

        ''' <inheritdoc/>
        Public Property ModificationDate As Date Implements ICachedStorageUnit.ModificationDate

        ''' <inheritdoc/>
        Public ReadOnly Property IsDummy As Boolean = False Implements ICachedStorageUnit.IsDummy

        ''' <inheritdoc/>
        Public Property Id As Guid Implements ICachedStorageUnit.Id

        ''' <inheritdoc/>
        Public Property NameWithoutExtension As String Implements ICachedStorageUnit.NameWithoutExtension

        ''' <inheritdoc/>
        Public Property LocalFolder As DirectoryInfo Implements ICachedStorageUnit.LocalFolder

        ''' <inheritdoc/>
        Public Property ParentFolderPath As StructuredPath Implements ICachedStorageUnit.ParentFolderPath

        ''' <inheritdoc/>
        Public Property CachedItems As IEnumerable(Of ICache(Of StoredContent.IStoredItem)) Implements ICachedStorageUnit.CachedItems

        ''' <inheritdoc/>
        Public Property LastEditor As String Implements ICachedStorageUnit.LastEditor

        ''' <inheritdoc/>
        Public Property IsHidden As Boolean Implements ICachedStorageUnit.IsHidden

        ''' <inheritdoc/>
        Public Property LibraryRoot As ILibraryRoot Implements ICachedStorageUnit.LibraryRoot

        ''' <summary>
        ''' New instance
        ''' </summary>
        ''' <param name="name">Name of the folder (with extension in name)</param>
        ''' <param name="distantPath"></param>
        ''' <param name="libraryRoot">Library root of content</param>
        Public Sub New(name As String, distantPath As StructuredPath, libraryRoot As ILibraryRoot)
            ' Name is kept as given, extension included; NameWithoutExtension is not derived from
            ' it and stays Nothing until set.
            Me.Name = name
            ' DistantPath and Name are read-only, so this constructor is the only place they get
            ' their values.
            Me.DistantPath = distantPath
            ' LibraryRoot has a setter, so this is only its starting value.
            Me.LibraryRoot = libraryRoot
        End Sub

        Public Sub Update(newModificationDate As Date) Implements ICachedStorageUnit.Update
            ' With Update unsupported, ModificationDate changes only through its setter.
            Throw New NotSupportedException()
        End Sub

        Public Function GetContentFile() As FileInfo Implements ICachedStorageUnit.GetContentFile
            ' No content file exists for this unit, so asking for one fails rather than returning
            ' Nothing.
            Throw New NotSupportedException()
        End Function

        Public Function HasMultipleContentFiles() As Boolean Implements ICachedStorageUnit.HasMultipleContentFiles
            Throw New NotSupportedException()
        End Function

        Public Function GetStoredItems() As List(Of StoredContent.IStoredItem) Implements ICachedStorageUnit.GetStoredItems
            ' CachedItems can still be set and read even though listing stored items through this
            ' method fails.
            Throw New NotSupportedException()
        End Function

        Public Function GetStoredItem(storedItemId As String) As StoredContent.IStoredItem Implements ICachedStorageUnit.GetStoredItem
            ' Throws before storedItemId is looked at, so Nothing or an unknown id also gives
            ' NotSupportedException rather than a lookup failure.
            Throw New NotSupportedException()
        End Function

    End Class
End Namespace
