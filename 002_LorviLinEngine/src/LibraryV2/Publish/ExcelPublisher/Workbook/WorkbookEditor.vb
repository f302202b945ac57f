' Edits a stored workbook entry by publishing the active Excel workbook as a whole rather than by
' changing single items inside it. Names are checked by a validator taken from the directory path
' at construction. Deletions are left to the next publish, and adding items is refused.
' Replacement passes the stored item's id and tags to the publisher.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Common.PathAndNameValidation
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Publish.ExcelPublisher.Workbook
Friend Class WorkbookEditor
    Inherits ExcelEditor

    Private ReadOnly _nameValidator As INameValidator

    Public Sub New(storageUnitName As String, directoryPath As Common.Helpers.StructuredPath)
        MyBase.New(storageUnitName, directoryPath)
        ' The validator comes from the directory path, so it stays fixed for this editor's
        ' lifetime.
        _nameValidator = directoryPath.GetNameValidator
    End Sub

    Protected Overrides Sub ThrowIfInvalidName(newName As String)
        _nameValidator.ThrowIfInvalid(newName)
    End Sub

    Protected Overrides Function DeleteSomeItemsLocallyAndReturnPublishCallback(cachedItems As List(Of ICache(Of IStoredItem))) As Func(Of Task)
        ' cachedItems is ignored, and the callback returns an already completed task, so awaiting
        ' it does nothing.
        Return Function()
                   ' Nothing to do, publish will actually delete and replace items
                   Return TaskExtensions2.CompletedTask
               End Function
    End Function

    ''' <summary>
    ''' A workbook entry is its own storage unit, published whole; nothing is added into it.
    ''' </summary>
    Public Overrides Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
        Throw New NotSupportedException
    End Function

    Public Overrides Async Function ReplaceAsync(cachedItem As ICache(Of IStoredItem)) As Task
        Log.Info("Started")
        ' The workbook that is active when this runs is published, not one taken from cachedItem.
        ' "Success" is logged only if the publish does not throw.
        Dim workbook = Engine.Excel.Application.ActiveWorkbook
        Await ExcelPublisher.PublishWholeWorkbookAsync(workbook, cachedItem.StoredItem.Id, cachedItem.StoredItem.Tags)
        Log.Info("Success")
    End Function

    Protected Overrides Async Function PublishAsync(content As PublishableContent, storedItems As List(Of IStoredItem), newName As String) As Task
        'Won't be called (ReplaceAsync is overriden)
        Await DirectCast(ExcelPublisher, ApplicationSpecificPublisher).
            PublishAsync(content, storedItems, newName)
    End Function
End Class
End Namespace
