' Contract for one configured library: its friendly, unexpanded and structured paths, default or
' suggestions flags, accessibility and path type. Members below list its distant storage units and
' remote tombstone databases, manage storage units, folders and files addressed by StructuredPath,
' locate publishable files, and report the latest modification time in UTC.
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.LibraryV2.LibraryRoots.Accessibility
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.LibraryRoots
    Public Interface ILibraryRoot
        Property FriendlyName As String
        ReadOnly Property UnexpandedPath As String
        ReadOnly Property Path As StructuredPath
        Property IsDefaultLibrary() As Boolean
        Property IsSuggestionsLibrary As Boolean
        ReadOnly Property Accessibility() As ILibraryAccessibility
        ReadOnly Property LibraryType() As PathType

        Function GetDistantStorageUnits() As IEnumerable(Of IDistantStorageUnit)
        Function GetRemoteTombstoneDatabases() As IEnumerable(Of ContentRepository.Tombstone.RemoteTombstoneDatabase)

        Function ComputeFriendlyPath(ByVal distantPath As String) As String

        Function DeleteStorageUnitsAsync(distantPaths As IEnumerable(Of StructuredPath)) As Task
        ''' <summary>
        ''' A Sub, so an unreachable storage unit can only be reported by throwing.
        ''' </summary>
        Sub ThrowIfStorageUnitIsUnreachable(distantPath As StructuredPath)

        Sub AddFolder(folderName As String, distantPath As StructuredPath)
        Function DeleteFolderAsync(distantPath As StructuredPath) As Task
        ''' <summary>
        ''' Likewise a Sub, so an unreachable folder surfaces only as an exception.
        ''' </summary>
        Sub ThrowIfFolderIsUnreachable(distantPath As StructuredPath)

        Function GetFile(distantPath As StructuredPath) As IFile
        Function GetFolder(distantPath As StructuredPath) As IFolder

        Function GetPublishableFileLocation(absolutePath As StructuredPath) As IPublishableFileLocation

        ''' <summary>
        ''' Takes a UTC time, matching GetLastModificationDateUtc, so both sides must be compared in
        ''' UTC.
        ''' </summary>
        Function HasChangedSince(dateTimeUtc As DateTime) As Boolean
        Function GetLastModificationDateUtc() As DateTime
    End Interface
End Namespace
