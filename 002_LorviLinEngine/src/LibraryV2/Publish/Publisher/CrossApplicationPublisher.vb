' Publishes a list of stored items as one archive file with the .lib extension. The items are
' wrapped in a single stored-content object and given to a shape archive filler, and the base
' publisher writes the archive and returns the resulting distant storage unit.
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Helpers

Namespace LibraryV2.Publish.Publisher
    Friend Class CrossApplicationPublisher
        Inherits PublisherBase

        Public Const ArchiveExtension As String = ".lib"

        ''' <summary>
        ''' Protected, so instances come only from derived classes or shared members.
        ''' </summary>
        Protected Sub New(fileNameWithoutExtension As String, publishDirectoryPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension, ArchiveExtension, publishDirectoryPath)
        End Sub

        Friend Function PublishAsync(storedItems As List(Of IStoredItem)) As Threading.Tasks.Task(Of IDistantStorageUnit)
            Dim storedContent = New Storage.StoredContent.StoredContent(storedItems)
            Dim filler = New ShapeArchiveFiller(storedContent)
            Return MyBase.PublishAsync(filler)
        End Function
    End Class
End Namespace
