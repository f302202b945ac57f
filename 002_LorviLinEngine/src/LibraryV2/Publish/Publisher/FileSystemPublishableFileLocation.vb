' Publishable location on the file system: the archive is first written to the final path with
' .tmp appended, then moved over the final path. The base class receives the temporary path, and
' this class keeps the final path for the move, the storage unit and the conflict checks.
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Publisher.Conflict
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.Publisher
    Public Class FileSystemPublishableFileLocation
        Inherits PublishableFileLocation

        Private ReadOnly _path As String

        ''' <summary>
        ''' Builds a new FileInfo on every access, so each use sees the file's current state.
        ''' </summary>
        Private ReadOnly Property File() As System.IO.FileInfo
            Get
                Return New System.IO.FileInfo(_path)
            End Get
        End Property

        Public Sub New(path As StructuredPath)
            MyBase.New(path.AppendExtension(".tmp").PathAsString)
            _path = path.PathAsString
        End Sub

        Protected Overrides Sub OverwriteDistantFileWithTemporaryFile()
            ' The target is removed first because FileInfo.MoveTo throws when the destination
            ' already exists.
            File.SaferDelete()
            ' Read again: the archive was written after the last look, and Mono's MoveTo trusts it.
            LocalTemporaryFile.Refresh()
            LocalTemporaryFile.MoveTo(_path)
        End Sub

        Public Overrides Function CreateDistantStorageUnit() As IDistantStorageUnit
            File.Refresh()
            Return New FileSystemStorageUnit(File)
        End Function

        Protected Overrides Function GetConflictFinder() As IPublishConflictFinder
            Return New PublishConflictFinder(New LocalFile(File.FullName), New LocalFile(LocalTemporaryFile.FullName))
        End Function

        Public Overrides Sub HandlePublishException(ex As Exception)
            FileSystemPublishExceptionHandler.ThrowUserMessageException(ex, File)
        End Sub

        Protected Overrides Sub CleanTemporaryFiles()
            ' No action
        End Sub
    End Class
End Namespace
