' Runs one upload at a time on a thread-pool thread and tracks it in a shared flag whose every
' change raises IsUploadingChanged.
Imports LorviLin.Engine.LibraryV2.Publish.Publisher

Namespace LibraryV2.Storage.DistantUnits
    Friend Class AsyncUploader

        Private Shared _isUploading As Boolean

        Public Shared Event IsUploadingChanged()

        Public Shared Property IsUploading As Boolean
            Get
                Return AsyncUploader._isUploading
            End Get
            Private Set(value As Boolean)
                AsyncUploader._isUploading = value
                RaiseEvent IsUploadingChanged()
            End Set
        End Property

        Public Shared Async Function UploadAsync(archiveFiller As IArchiveFiller, publishableFileLocation As IPublishableFileLocation) As Task
            ' A call made while the flag is set throws instead of waiting or queuing.
            If IsUploading Then Throw New InvalidOperationException("Cannot upload multiple content simultaneously")

            IsUploading = True
            Await Task.Run(Sub()
                               Try
                                   publishableFileLocation.Upload(archiveFiller)
                               Finally
                                   ' Clearing the flag in Finally resets it even when Upload
                                   ' throws, and the exception then surfaces through the awaited
                                   ' task. The event raised here fires on the worker thread.
                                   IsUploading = False
                               End Try
                           End Sub)
        End Function

    End Class
End Namespace
