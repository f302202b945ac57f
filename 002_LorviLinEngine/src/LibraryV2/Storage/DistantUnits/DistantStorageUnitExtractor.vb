Imports LorviLin.Common.FileIO
Imports System.IO.Compression
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent.Deserialization
Imports System.IO

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Service which extracts the right content of a storage unit
    ''' </summary>
    Friend Class DistantStorageUnitExtractor
        ''' <summary>Downloader of the storage unit</summary>
        ReadOnly _downloader As IDownloader

        ''' <summary>
        ''' New instance
        ''' </summary>
        ''' <param name="storageUnitDownloader">Downloader of the storage unit</param>
        Public Sub New(storageUnitDownloader As IDownloader)
            _downloader = storageUnitDownloader
        End Sub

        ''' <summary>
        ''' Tries to download and extract the storage unit to the given path
        ''' </summary>
        ''' <param name="cachedStorageUnitPath">Path where to extract the storage unit</param>
        Public Sub TryExtractTo(cachedStorageUnitPath As String)
            ' The temporary file is disposed after extraction whether or not the download or
            ' extraction succeeded.
            Using localZipFile As New TemporaryFile("")
                ' Both downloaders shown log failures instead of throwing, so extraction still
                ' runs and may meet an empty or missing zip.
                _downloader.TryDownload(localZipFile.Path)
                TryExtractFile(localZipFile, cachedStorageUnitPath)
            End Using
        End Sub

        ''' <summary>
        ''' Try to extract the local zip file to the given folder
        ''' </summary>
        Private Shared Sub TryExtractFile(localZipFile As TemporaryFile, destination As String)
            Try

                ' Throws if a target file already exists. Any failure is only logged, and files
                ' written before it stay in the destination.
                ZipFile.ExtractToDirectory(localZipFile.Path, destination)

            Catch ex As Exception
                Log.Error($"Extraction failed in ""{destination}""", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds a ready-to-use cached storage unit
        ''' </summary>
        Public Function BuildCachedStorageUnit(cachedStorageUnitPath As String,
                                               distantFileInformation As DistantFileInformation) As ICachedStorageUnit
            Dim storedContentDeserializer As New StoredContentDeserializer()
            ' TryBuild's result is returned unchanged, whatever it yields for a missing or
            ' incomplete folder.
            Dim cachedStorageUnit As ICachedStorageUnit = LocalCache.CachedStorageUnit.TryBuild(New DirectoryInfo(cachedStorageUnitPath),
                                                                                     distantFileInformation,
                                                                                     storedContentDeserializer)
            Return cachedStorageUnit
        End Function

    End Class
End Namespace
