Imports LorviLin.Common.OnlineFileStorage
Imports LorviLin.Common.Logging

Namespace LibraryV2.Storage.DistantUnits
    ''' <summary>
    ''' Downloader for online storage units
    ''' </summary>
    ''' <value>
    ''' Online storage units have been previously synchronized and so
    ''' file is present physically.
    ''' </value>
	Friend Class OnlineFileDownloader
		Implements IDownloader

		ReadOnly _fileWrapper As IOnlineFileWrapper

		''' <summary>
		''' New instance
		''' </summary>
		''' <param name="fileWrapper">File wrapper</param>
		Public Sub New(fileWrapper As IOnlineFileWrapper)
			_fileWrapper = fileWrapper
		End Sub

		''' <inheritdoc/>
		Public Sub TryDownload(destination As String) Implements IDownloader.TryDownload
            Try

                ' Failures are logged and swallowed. The caller learns of them only when
                ' extraction fails.
                _fileWrapper.DownloadTo(destination)

            Catch ex As Exception
                ' Logs only the message, not the exception with its stack trace as
                ' WindowsFileDownloader does.
                Log.Error($"Download failed for ""{_fileWrapper.Path}"" ({ex.Message})")

            End Try
        End Sub

	End Class

End Namespace
