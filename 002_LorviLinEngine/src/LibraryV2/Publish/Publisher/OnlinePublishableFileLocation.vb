' Publishes a file to online storage in stages. The archive is first written to a local temporary
' file, then uploaded under a ".tmp" name beside the target, and then renamed to the final name.
' The end-of-publish callback runs only after that rename. Conflict detection checks both the
' final and the ".tmp" online files, and failures are turned into user-facing messages that carry
' the full online path.
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.FileOrFolder
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Common.SharePoint
Imports LorviLin.Engine.LibraryV2.Publish.Publisher.Conflict
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.Publisher
    Public Class OnlinePublishableFileLocation
        Inherits PublishableFileLocation

        Private ReadOnly _onlineFileStorage As IOnlineFileStorageWrapper
        Private ReadOnly _endOfPublishCallBack As Action
        Private ReadOnly _relativePath As UrlLikePath
        Private ReadOnly _sharePointTemporaryRelativePath As UrlLikePath

        Private ReadOnly Property FullPath As String
            Get
                Return _onlineFileStorage.Path.Combine(_relativePath).PathAsString
            End Get
        End Property

        Public Sub New(relativePath As UrlLikePath, onlineFileStorage As IOnlineFileStorageWrapper, endOfPublishCallBack As Action)
            ' The base class receives a newly created local temporary file path, so the content is
            ' written locally before any upload.
            MyBase.New(LorviLin.Common.Config.FileSystem.CreateTempFileInfo("", False).FullName)
            _relativePath = relativePath
            ' For example, a target ending "report.lib" gets an upload path ending
            ' "report.lib.tmp", which keeps the published file untouched until the rename.
            _sharePointTemporaryRelativePath = DirectCast(_relativePath.AppendToFileName(".tmp"), UrlLikePath)
            _onlineFileStorage = onlineFileStorage
            _endOfPublishCallBack = endOfPublishCallBack
        End Sub

        Protected Overrides Sub OverwriteDistantFileWithTemporaryFile()
            Using stream = LocalTemporaryFile.OpenRead()
                _onlineFileStorage.UploadFile(_sharePointTemporaryRelativePath, stream)
            End Using

            ' The upload finishes before the rename, and the callback waits for both.
            Dim newConflictingOnlineFileWrapper = _onlineFileStorage.GetFileOrNothing(_sharePointTemporaryRelativePath)
            newConflictingOnlineFileWrapper.Rename(_relativePath.FileOrFolderName.Replace(".tmp", String.Empty))

            _endOfPublishCallBack.Invoke()
        End Sub

        Public Overrides Function CreateDistantStorageUnit() As IDistantStorageUnit
            Try
                Dim fileWrapper = _onlineFileStorage.GetFileOrNothing(_relativePath)
                Return New OnlineStorageUnit(fileWrapper)
            Catch ex As Exception
                Throw New ErrorMessageException(String.Format(Messages.Instance.OnlineFileStorage.CannotRetrieveFile, FullPath), ex)
            End Try
        End Function

        Protected Overrides Function GetConflictFinder() As IPublishConflictFinder
            ' Both online files get no-op callbacks, so conflict checks never trigger the
            ' end-of-publish action.
            Return New PublishConflictFinder(New OnlineFile(_onlineFileStorage, _relativePath, Sub()
                                                                                            End Sub), New OnlineFile(_onlineFileStorage, _sharePointTemporaryRelativePath, Sub()
                                                                                                                                                                   End Sub))
        End Function

        Public Overrides Sub HandlePublishException(ex As Exception)
            SharePointLibraryExceptionHandler.ThrowUserMessageException(ex, FullPath)
        End Sub

        Protected Overrides Sub CleanTemporaryFiles()
            ' Only the local copy is deleted here.
            LocalTemporaryFile.TrySaferDelete()
        End Sub
    End Class
End Namespace
