' Edits a Word-published storage unit through the WordPublisher that the base class builds from
' the same name and path. Renames are checked with the validator of the target directory. A
' replace republishes Word's active document using the existing item's Id and Tags.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.PathAndNameValidation

Namespace LibraryV2.Publish.WordPublisher.Document

    Friend Class DocumentEditor
        Inherits WordEditor

        Private ReadOnly _nameValidator As INameValidator

        Public Sub New(storageUnitName As String, directoryPath As Common.Helpers.StructuredPath)
            MyBase.New(storageUnitName, directoryPath)
            ' The validator comes from the publish directory path, so WordEditor.RenameAsync
            ' checks new names against it.
            _nameValidator = directoryPath.GetNameValidator
        End Sub

        Protected Overrides Sub ThrowIfInvalidName(newName As String)
            _nameValidator.ThrowIfInvalid(newName)
        End Sub

        Public Overrides Function AddAsync(cachedStorageUnit As Storage.LocalCache.ICachedStorageUnit) As Task(Of Storage.StoredContent.IStoredItem)
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' The returned callback finishes at once without doing anything, and no item is removed
        ''' here.
        ''' </summary>
        Protected Overrides Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of Storage.LocalCache.ICache(Of Storage.StoredContent.IStoredItem))) As Func(Of Task)
            Return Function()
                       Return TaskExtensions2.CompletedTask
                   End Function
        End Function

        Public Overrides Async Function ReplaceAsync(cachedItem As Storage.LocalCache.ICache(Of Storage.StoredContent.IStoredItem)) As Task
            Log.Info("Started")
            Dim document = Engine.Word.Application.ActiveDocument
            ' The stored item's Id and Tags are passed, where DocumentPublisher passes Nothing;
            ' "Success" is logged only if the publish does not throw.
            Await Me.WordPublisher.PublishDocumentAsync(document, cachedItem.StoredItem.Id, cachedItem.StoredItem.Tags)
            Log.Info("Success")
        End Function
    End Class

End Namespace
