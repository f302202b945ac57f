Imports System.IO
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.LibraryV2.LibraryRoots.Accessibility
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.LibraryRoots
    ''' <summary>
    ''' A library folder named by the user (FriendlyName) and reached through its path, whose
    ''' environment variables are expanded (Path). Its storage units are the library files
    ''' published in it and its sub folders.
    ''' </summary>
    Public Class LibraryRoot
        Implements ILibraryRoot


        Public Property FriendlyName As String Implements ILibraryRoot.FriendlyName
        Public ReadOnly Property UnexpandedPath As String Implements ILibraryRoot.UnexpandedPath
        Public ReadOnly Property Path As StructuredPath Implements ILibraryRoot.Path
        Public ReadOnly Property LibraryType As PathType Implements ILibraryRoot.LibraryType
        Public Property IsDefaultLibrary As Boolean Implements ILibraryRoot.IsDefaultLibrary
        Public Property IsSuggestionsLibrary As Boolean Implements ILibraryRoot.IsSuggestionsLibrary
        Public ReadOnly Property Accessibility As ILibraryAccessibility Implements ILibraryRoot.Accessibility

        Friend Sub New(friendlyName As String, unexpandedPath As String, libraryType As PathType)
            Me.FriendlyName = friendlyName
            Me.UnexpandedPath = unexpandedPath
            Me.LibraryType = libraryType
            Path = Environment.ExpandEnvironmentVariables(If(unexpandedPath, String.Empty)).ToStructuredPath()
            Accessibility = New FileSystemLibraryAccessibility(Me)
        End Sub

        Private ReadOnly Property Folder As DirectoryInfo
            Get
                Return New DirectoryInfo(Path.PathAsString)
            End Get
        End Property

        Public Function GetDistantStorageUnits() As IEnumerable(Of IDistantStorageUnit) Implements ILibraryRoot.GetDistantStorageUnits
            If Not Folder.Exists Then Return Enumerable.Empty(Of IDistantStorageUnit)
            Return Folder.EnumerateFiles("*", SearchOption.AllDirectories).
                Where(Function(file) PublisherFileExtensions.All.Contains(file.Extension, StringComparer.OrdinalIgnoreCase)).
                Select(Function(file) DirectCast(New FileSystemStorageUnit(file), IDistantStorageUnit)).ToList()
        End Function

        Public Function GetRemoteTombstoneDatabases() As IEnumerable(Of ContentRepository.Tombstone.RemoteTombstoneDatabase) Implements ILibraryRoot.GetRemoteTombstoneDatabases
            Return Enumerable.Empty(Of ContentRepository.Tombstone.RemoteTombstoneDatabase)
        End Function

        ''' <summary>
        ''' The friendly name, then the path inside the library: "Team/Sales/deck.pptlib".
        ''' </summary>
        Public Function ComputeFriendlyPath(distantPath As String) As String Implements ILibraryRoot.ComputeFriendlyPath
            Dim relativePath = distantPath.ToStructuredPath().RelativePathFrom(Path).PathAsString.Replace("\"c, "/"c).Trim("/"c)
            Return If(relativePath = String.Empty, FriendlyName, $"{FriendlyName}/{relativePath}")
        End Function

        Public Function DeleteStorageUnitsAsync(distantPaths As IEnumerable(Of StructuredPath)) As Task Implements ILibraryRoot.DeleteStorageUnitsAsync
            Return Task.Run(Sub()
                                For Each distantPath In distantPaths
                                    File.Delete(distantPath.PathAsString)
                                Next
                            End Sub)
        End Function

        Public Sub ThrowIfStorageUnitIsUnreachable(distantPath As StructuredPath) Implements ILibraryRoot.ThrowIfStorageUnitIsUnreachable
            If Not File.Exists(distantPath.PathAsString) Then Throw New FileNotFoundException(Nothing, distantPath.PathAsString)
        End Sub

        Public Sub AddFolder(folderName As String, distantPath As StructuredPath) Implements ILibraryRoot.AddFolder
            Directory.CreateDirectory(distantPath.Combine(folderName).PathAsString)
        End Sub

        Public Function DeleteFolderAsync(distantPath As StructuredPath) As Task Implements ILibraryRoot.DeleteFolderAsync
            Return Task.Run(Sub() Directory.Delete(distantPath.PathAsString, True))
        End Function

        Public Sub ThrowIfFolderIsUnreachable(distantPath As StructuredPath) Implements ILibraryRoot.ThrowIfFolderIsUnreachable
            If Not Directory.Exists(distantPath.PathAsString) Then Throw New DirectoryNotFoundException(distantPath.PathAsString)
        End Sub

        Public Function GetFile(distantPath As StructuredPath) As IFile Implements ILibraryRoot.GetFile
            Return New LocalFile(distantPath.PathAsString)
        End Function

        Public Function GetFolder(distantPath As StructuredPath) As IFolder Implements ILibraryRoot.GetFolder
            Return New LocalFolder(distantPath.PathAsString)
        End Function

        Public Function GetPublishableFileLocation(absolutePath As StructuredPath) As IPublishableFileLocation Implements ILibraryRoot.GetPublishableFileLocation
            Return New FileSystemPublishableFileLocation(absolutePath)
        End Function

        Public Function HasChangedSince(dateTimeUtc As Date) As Boolean Implements ILibraryRoot.HasChangedSince
            Return GetLastModificationDateUtc() > dateTimeUtc
        End Function

        ''' <summary>
        ''' The newest write time of the library folder, its sub folders and storage units.
        ''' </summary>
        Public Function GetLastModificationDateUtc() As Date Implements ILibraryRoot.GetLastModificationDateUtc
            If Not Folder.Exists Then Return Date.MinValue
            Return Folder.EnumerateFileSystemInfos("*", SearchOption.AllDirectories).
                Select(Function(info) info.LastWriteTimeUtc).
                DefaultIfEmpty(Folder.LastWriteTimeUtc).Max()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other = TryCast(obj, ILibraryRoot)
            Return other IsNot Nothing AndAlso String.Equals(other.UnexpandedPath, UnexpandedPath, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(If(UnexpandedPath, String.Empty))
        End Function
    End Class
End Namespace
