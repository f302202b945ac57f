Imports System.IO
Imports System.IO.Compression
Imports LorviLin.Engine.LibraryV2.Publish.Publisher.Conflict
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.Publisher
    ''' <summary>
    ''' Where a library file is published: the archive is first written in a local temporary
    ''' file, then replaces the distant file. A distant file changed since it was cached is a
    ''' conflict, unless the user agreed to overwrite it.
    ''' </summary>
    Public MustInherit Class PublishableFileLocation
        Implements IPublishableFileLocation

        Private _overwriteAuthorized As Boolean

        Protected ReadOnly Property LocalTemporaryFile As FileInfo

        Protected Sub New(localTemporaryFilePath As String)
            LocalTemporaryFile = New FileInfo(localTemporaryFilePath)
        End Sub

        Protected MustOverride Sub OverwriteDistantFileWithTemporaryFile()
        Public MustOverride Function CreateDistantStorageUnit() As IDistantStorageUnit Implements IPublishableFileLocation.CreateDistantStorageUnit
        Protected MustOverride Function GetConflictFinder() As IPublishConflictFinder
        Public MustOverride Sub HandlePublishException(ex As Exception) Implements IPublishableFileLocation.HandlePublishException
        Protected MustOverride Sub CleanTemporaryFiles()

        Public Function PublishConflictExists() As Boolean
            Return GetConflictFinder().PublishConflictExists()
        End Function

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublishableFileLocation.IsOverrideUnNecessaryOrAuthorizedByUser
            Dim conflictFinder = GetConflictFinder()
            If Not conflictFinder.PublishConflictExists() Then Return True
            _overwriteAuthorized = conflictFinder.IsOverrideUnNecessaryOrAuthorizedByUser()
            Return _overwriteAuthorized
        End Function

        Public Sub Upload(archiveFiller As IArchiveFiller) Implements IPublishableFileLocation.Upload
            If Not _overwriteAuthorized Then GetConflictFinder().ThrowIfPublishConflictExists()
            Try
                LocalTemporaryFile.Refresh()
                If LocalTemporaryFile.Exists Then LocalTemporaryFile.Delete()
                Using archive = ZipFile.Open(LocalTemporaryFile.FullName, ZipArchiveMode.Create)
                    archiveFiller.FillZipArchive(archive)
                End Using
                OverwriteDistantFileWithTemporaryFile()
            Catch ex As Exception
                LocalTemporaryFile.Refresh()
                If LocalTemporaryFile.Exists Then LocalTemporaryFile.Delete()
                HandlePublishException(ex)
                Throw
            Finally
                CleanTemporaryFiles()
            End Try
        End Sub
    End Class
End Namespace
