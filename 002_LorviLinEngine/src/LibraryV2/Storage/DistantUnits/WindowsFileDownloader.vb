Imports LorviLin.Common.Logging
Imports IO = System.IO

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Downloader for filesystem storage units
    ''' </summary>
    ''' <value>
    ''' Filesystem-located storage units are located in Windows filesystem
    ''' </value>
    Friend Class WindowsFileDownloader
        Implements IDownloader

        ReadOnly _source As IO.FileInfo

        Public Sub New(source As IO.FileInfo)
            _source = source
        End Sub

        Public Sub TryDownload(destination As String) Implements IDownloader.TryDownload
            Try

                ' CopyTo without overwrite throws if the destination exists. That and any other
                ' failure are logged, not thrown.
                _source.CopyTo(destination)

            Catch ex As Exception
                Log.Error($"Download failed for ""{_source.FullName}""", ex)

            End Try
        End Sub
    End Class

End Namespace
