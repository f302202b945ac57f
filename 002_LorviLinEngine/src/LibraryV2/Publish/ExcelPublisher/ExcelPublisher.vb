' Publishes Excel content to distant storage, either a whole workbook or only the sheets the user
' selected, by pairing a publishable content object with a list of stored items and passing both
' to the inherited PublishAsync. For a whole workbook, the content comes from a temporary template
' copy and the stored item comes from the workbook factory. For a selection, the sheets are first
' copied into a new .xlsx saved to a temporary file and read back as Open XML content, and the
' file is deleted before upload; the stored item then comes from the sheet deck factory. Both
' factories share one thumbnail creator built in the constructor.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Config
Imports LorviLin.Common.Enums
Imports LorviLin.Common.Extensions.FileInfoExtensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.Excel
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Workbook
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.ExcelWorkbookExtensions

Namespace LibraryV2.Publish.ExcelPublisher
Friend Class ExcelPublisher : Inherits ApplicationSpecificPublisher
    
    Public Const ArchiveExtension = ".xllib"
    
    Private ReadOnly _storedWorkbookFactory As StoredWorkbookFactory
    
    Protected ReadOnly Property StoredSheetDeckFactory As StoredSheetDeckFactory
    
    ''' <summary>
    ''' Both factories receive the same ThumbnailCreator instance.
    ''' </summary>
    Public Sub New(fileNameWithoutExtension As String, publishFolderPath As StructuredPath)
        MyBase.New(fileNameWithoutExtension, ArchiveExtension, publishFolderPath)
        Dim thumbnailCreator = New ThumbnailCreator
        Me._storedWorkbookFactory = New StoredWorkbookFactory(thumbnailCreator)
        Me._StoredSheetDeckFactory = New StoredSheetDeckFactory(thumbnailCreator)
    End Sub
    
    ''' <summary>
    ''' Being Overridable, this can be replaced to return other or extra items; here the list always
    ''' holds exactly one sheet deck, built from the source sheets with 1 as its last argument.
    ''' </summary>
    Protected Overridable Function BuildStoredItems(sheets As Microsoft.Office.Interop.Excel.Sheets, storageWorkbookName As String) As List(Of IStoredItem)
        Dim storedItems As New List(Of IStoredItem)
        storedItems.Add(StoredSheetDeckFactory.Build(sheets, storageWorkbookName, 1))
        Return storedItems
    End Function
    
    Private Shared Sub CreateTemporaryWorkbook(destinationFile As System.IO.FileInfo, sheetsToCopy As Microsoft.Office.Interop.Excel.Sheets)
        Dim sourceWorkbook = CType(sheetsToCopy.Parent, Microsoft.Office.Interop.Excel.Workbook)
        Dim destinationWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            destinationWorkbook = ToolsExcel.AddXlsxWorkbook(Engine.Excel.Application)
            ' Saving the empty workbook first gives it its file path, so the save in the Finally
            ' block writes the copied sheets to this same file.
            destinationWorkbook.SaveAs(destinationFile, FileFormat:=XlFileFormat2007.xlsx)
            ToolsExcel.TryCopyThemeAcrossWBs(sourceWorkbook, destinationWorkbook)
            CopySheetsIntoWorkbook(sheetsToCopy, destinationWorkbook)
        Finally
            ' Runs even when a step fails, so the workbook opened in Excel is not left behind; a
            ' Nothing workbook, from a failed creation, is skipped.
            TrySaveAndCloseSafeMode(destinationWorkbook)
        End Try
    End Sub
    
    Private Shared Sub CopySheetsIntoWorkbook(sheetsToCopy As Microsoft.Office.Interop.Excel.Sheets, destinationWorkbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim destinationWorkbookSheets = destinationWorkbook.Sheets
        Dim countOfDestinationSheets = destinationWorkbookSheets.Count
        ' A new workbook comes with default sheets, and Excel cannot remove every sheet of a
        ' workbook, so the copies go after the last default sheet before the defaults are deleted;
        ' e.g. 1 default plus 3 copies gives 4 sheets, deleting the first 1 leaves the 3 copies in
        ' their order.
        sheetsToCopy.Copy(After:=destinationWorkbookSheets(countOfDestinationSheets))
        RemoveFirstWorksheets(destinationWorkbookSheets, countOfDestinationSheets)
    End Sub
    
    Private Shared Sub RemoveFirstWorksheets(sheets As Microsoft.Office.Interop.Excel.Sheets, numberOfSheetsToRemove As Int32)
        For n = 1 To numberOfSheetsToRemove
            ' Always item 1: each delete shifts the remaining sheets down, so the next default
            ' sheet becomes the first.
            Dim deletedSheet = CType(sheets.Item(1), Microsoft.Office.Interop.Excel.Worksheet)
            deletedSheet.Delete()
        Next
    End Sub
    
    Private Shared Sub TrySaveAndCloseSafeMode(workbook As Microsoft.Office.Interop.Excel.Workbook)
        If workbook Is Nothing Then
            Exit Sub
        End If
        
        Try
            workbook.SaveAndCloseSafeMode
        Catch
            ' If saving fails, the workbook is closed without saving so it does not stay open, and
            ' the original exception is rethrown.
            workbook.Close(SaveChanges:=False)
            Throw
        End Try
    End Sub
    
    Public Shared Function GetDocument(sourceWorkbook As Microsoft.Office.Interop.Excel.Workbook) As ExcelContent
        ' The temporary template copy is disposed as soon as AsTemplate returns.
        Using tempWorkbookCopy = New TemporaryDocument.TemporaryWorkbookTemplateCopy(sourceWorkbook)
            Return ExcelContent.AsTemplate(sourceWorkbook, tempWorkbookCopy.File)
        End Using
    End Function
    
    Public Async Function PublishWholeWorkbookAsync(workbook As Microsoft.Office.Interop.Excel.Workbook, Optional id As String = Nothing, Optional tags As Tags = Nothing) As Task(Of IDistantStorageUnit)
        ' Rejects an oversized workbook before any stored item is built.
        SelectionManager.ThrowIfTooManySheetsToPublish(workbook.Sheets)
        Dim storedWorkbook = _storedWorkbookFactory.Build(workbook, StorageUnitName, id, tags)
        Dim storedItems = New List(Of IStoredItem) From {storedWorkbook}
        Dim storageUnit = Await PublishAsync(GetDocument(workbook), storedItems, StorageUnitName)
        Return storageUnit
    End Function
    
    Public Async Function PublishSelectedSheetsAsync(storageWorkbookName As String) As Task(Of IDistantStorageUnit)
        Dim sheetsToPublish = SelectionManager.GetSheetsToPublishOrNothing
        ' No selection to publish yields Nothing rather than an exception, so callers must check
        ' the result.
        If sheetsToPublish Is Nothing Then
            Return Nothing
        End If
        Dim storageUnit = Await PublishSheetsAsync(sheetsToPublish, storageWorkbookName)
        Return storageUnit
    End Function
    
    Private Async Function PublishSheetsAsync(sheets As Microsoft.Office.Interop.Excel.Sheets, storageWorkbookName As String) As Task(Of IDistantStorageUnit)
        Dim archiveFile As IO.FileInfo = CreateTempFileInfo("", False)
        Dim content As ExcelContent
        Try
            CreateTemporaryWorkbook(archiveFile, sheets)
            content = ExcelContent.AsOpenXmlWorkbook(archiveFile)
        Finally
            ' The temporary file is deleted whether or not building or reading it succeeded.
            archiveFile.TrySaferDelete
        End Try
        ' Stored items are built from the source sheets, not from the temporary copy.
        Dim storedItems As List(Of IStoredItem) = BuildStoredItems(sheets, storageWorkbookName)
        Dim storageUnit = Await PublishAsync(content, storedItems, storageWorkbookName)
        Return storageUnit
    End Function
    
    Private Async Function PublishAsync(content As PublishableContent, storedItems As List(Of IStoredItem), storageWorkbookName As String) As Task(Of IDistantStorageUnit)
        ' Thin wrapper over the base class publish; the list of stored items and the storage name
        ' pass through unchanged.
        Dim storageUnit = Await MyBase.PublishAsync(content, storedItems, storageWorkbookName)
        Return storageUnit
    End Function
End Class
End Namespace
