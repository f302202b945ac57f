Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits

Namespace LibraryV2.Publish.Publisher
    ''' <summary>
    ''' Publishes an archive as the library file StorageUnitName + extension in the publish
    ''' folder.
    ''' </summary>
    Friend MustInherit Class PublisherBase

        Private ReadOnly _fileExtension As String
        Private ReadOnly _publishDirectoryPath As StructuredPath
        Private _location As PublishableFileLocation
        Private _locationPath As StructuredPath

        Protected Property StorageUnitName As String

        Protected Sub New(fileNameWithoutExtension As String, fileExtension As String, publishDirectoryPath As StructuredPath)
            StorageUnitName = fileNameWithoutExtension
            _fileExtension = fileExtension
            _publishDirectoryPath = publishDirectoryPath
        End Sub

        Protected ReadOnly Property DistantPath As StructuredPath
            Get
                Return _publishDirectoryPath.Combine(StorageUnitName & _fileExtension)
            End Get
        End Property

        ''' <summary>
        ''' The location is kept while the name stays the same, so an overwrite the user agreed
        ''' to holds for the publish that follows.
        ''' </summary>
        Private ReadOnly Property Location As PublishableFileLocation
            Get
                If _location Is Nothing OrElse Not DistantPath.Equals(_locationPath) Then
                    _locationPath = DistantPath
                    _location = New FileSystemPublishableFileLocation(_locationPath)
                End If
                Return _location
            End Get
        End Property

        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean
            Return Location.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        ''' <summary>
        ''' True when the distant file changed since this copy of the library last saw it.
        ''' </summary>
        Public Function IsConflict() As Boolean
            Return Location.PublishConflictExists()
        End Function

        Protected Async Function PublishAsync(archiveFiller As IArchiveFiller) As Task(Of IDistantStorageUnit)
            Dim fileLocation = Location
            Await Task.Run(Sub() fileLocation.Upload(archiveFiller))
            Return fileLocation.CreateDistantStorageUnit()
        End Function
    End Class
End Namespace
