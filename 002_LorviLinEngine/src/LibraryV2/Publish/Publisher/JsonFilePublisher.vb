' Publishes stored items as a .jsonlib archive through PublisherBase, packaging them with a
' JsonFileArchiveFiller.
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.Publisher
    Friend Class JsonFilePublisher
        Inherits PublisherBase

        Public Const ArchiveExtension As String = ".jsonlib"

        Public Sub New(fileNameWithoutExtension As String, publishDirectoryPath As StructuredPath)
            MyBase.New(fileNameWithoutExtension, ArchiveExtension, publishDirectoryPath)
        End Sub

        Friend Function PublishAsync(storedItems As List(Of IStoredItem)) As Task(Of IDistantStorageUnit)
            Dim storedContent As New Storage.StoredContent.StoredContent(storedItems)
            ' The first item must be an IStoredJsonFile, and its content feeds the filler; an
            ' empty list makes First throw, and any other item type fails the conversion.
            Dim jsonFile As Storage.JsonFile.IStoredJsonFile = storedItems.First()
            Dim archiveFiller As New JsonFileArchiveFiller(storedContent, jsonFile.JsonFileContent)

            Return MyBase.PublishAsync(archiveFiller)
        End Function
    End Class
End Namespace
