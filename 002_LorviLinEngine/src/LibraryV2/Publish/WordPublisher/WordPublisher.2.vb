' Publishes Word content to a distant storage unit as a ".wdlib" archive, leaving the upload
' itself to the inherited PublishAsync overload. Each entry point builds a WordContent from a
' temporary template copy of a Word document, pairs it with a list of stored items, and passes
' both to that base overload. A selection is first copied into a hidden scratch document, which is
' closed without saving once publishing ends or fails. A whole document must already be saved and
' is wrapped as one stored item by the factory.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.Config
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Language.Messages
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Exceptions
Imports LorviLin.Engine.Tools.Extensions.Word
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports LorviLin.Engine.LibraryV2.Publish.Publisher

Namespace LibraryV2.Publish.WordPublisher
Friend Class WordPublisher
    Inherits ApplicationSpecificPublisher

    ''' <summary>
    ''' Builds the single stored item for whole-document publishing; it is created in the
    ''' constructor with a new thumbnail creator.
    ''' </summary>
    Private ReadOnly _storedDocumentFactory As StoredDocumentFactory

    Public Const ArchiveExtension As String = ".wdlib"

    Public Sub New(ByVal fileNameWithoutExtension As String, publishFolderPath As StructuredPath)
        MyBase.New(fileNameWithoutExtension, ArchiveExtension, publishFolderPath)

        Dim thumbnailCreator = New ThumbnailCreator()
        _storedDocumentFactory = New StoredDocumentFactory(thumbnailCreator)
    End Sub

    ''' <summary>
    ''' The invisible document is saved at once to a temporary file, so it has a path on disk before
    ''' any content is copied into it.
    ''' </summary>
    Private Shared Function CreateEmptyDocument() As MsWord.Document
        Dim doc As MsWord.Document = Engine.Word.Application.Documents.Add(Visible:=MsoTriState.msoFalse)
        Dim fileName As Object = LorviLin.Common.Config.FileSystem.CreateTempFileInfo("", False).FullName
        doc.SaveAs(fileName, WdSaveFormat.wdFormatDocumentDefault, AddToRecentFiles:=False)
        Return doc
    End Function

    Friend Shared Function GetDocument(sourceDocument As MsWord.Document) As WordContent
        ' The Using block disposes the template copy after WordContent is read from it, even
        ' though Return sits inside.
        Using temporaryDocumentCopy As New TemporaryDocumentTemplateCopy(sourceDocument)
            Return WordContent.FromTemplateCopy(temporaryDocumentCopy)
        End Using
    End Function

    Public Async Function PublishSelectedRangeAsync(selection As Selection) As Task(Of IDistantStorageUnit)
        Dim document As MsWord.Document = Nothing
        Try
            document = CreateEmptyDocument()
            Dim editableDocument As New EditableDocument(document, New List(Of IStoredItem))
            Await editableDocument.AddSelectedRangeAsync(selection)
            Return Await PublishAsync(GetDocument(document), editableDocument.StoredItems, StorageUnitName)
        Finally
            ' The null check covers CreateEmptyDocument throwing before assignment; False closes
            ' without saving the scratch content.
            If document IsNot Nothing Then document.Close(False)
        End Try
    End Function

    Public Async Function PublishDocumentAsync(document As MsWord.Document, Optional id As String = Nothing, Optional tags As Tags = Nothing) As Task(Of IDistantStorageUnit)
        ' Unsaved documents are rejected with a user message before anything is built or stored.
        If Not document.ReallySaved() Then Throw New ErrorMessageException(Messages.Instance.Word.Library.DocMustBeSaved)
        Dim storedDocument As IStoredDocument = _storedDocumentFactory.Build(document, StorageUnitName, id, tags)
        Return Await PublishAsync(GetDocument(document), New List(Of IStoredItem) From {storedDocument}, StorageUnitName)
    End Function

    Public Overloads Async Function PublishAsync(editableDocument As EditableDocument, Optional forcedDocumentName As String = Nothing) As Task(Of IDistantStorageUnit)
        Dim wordDocumentContent = GetDocument(editableDocument.Document)
        ' Unlike the other entry points, this passes forcedDocumentName, which defaults to
        ' Nothing, rather than StorageUnitName.
        Return Await PublishAsync(wordDocumentContent, editableDocument.StoredItems, forcedDocumentName)
    End Function


End Class
End Namespace
