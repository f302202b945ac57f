Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.Publisher
    ''' <summary>
    ''' Publishes stored items together with the Office document they come from (a presentation,
    ''' workbook or document), saved in the archive as "Content" + the document's extension.
    ''' </summary>
    Friend MustInherit Class ApplicationSpecificPublisher
        Inherits PublisherBase

        Public Const ContentFileNameWithoutExtension As String = "Content"

        Protected Sub New(fileNameWithoutExtension As String, fileExtension As String, publishFolderPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension, fileExtension, publishFolderPath)
        End Sub

        Protected Shared Function CreateTempFileInfo(extension As String, createFile As Boolean) As IO.FileInfo
            Return LorviLin.Common.Config.FileSystem.CreateTempFileInfo(extension, createFile)
        End Function

        Public Overridable Function PublishAsync(content As PublishableContent, storedItems As List(Of IStoredItem), storageUnitName As String) As Task(Of IDistantStorageUnit)
            If storageUnitName IsNot Nothing Then Me.StorageUnitName = storageUnitName
            Dim storedContent As New Storage.StoredContent.StoredContent(storedItems)
            Return MyBase.PublishAsync(New ArchiveFiller(storedContent, content.Data, ContentFileNameWithoutExtension & content.Extension))
        End Function
    End Class
End Namespace
