' Copies the worksheet batch size from any IExcelCleanSettings into a plain serializable object,
' so the value the crop action uses to decide when to reopen the document can cross into the clean
' operation.
Imports LorviLin.Common.Attributes

Namespace Excel.Modeling.Clean.Settings

    ''' <inheritdoc />
    <Serializable,
     SerializedIn("Execute", Common.Attributes.Method.Receive, "Needed during the clean operation, see ->SpreadsheetDocumentCleanWrapper")>
    Public Class ExcelCleanSettingsDTO
        Implements IExcelCleanSettings

        Public Sub New(excelCleanSettings As IExcelCleanSettings)
            ExcelCleanWorksheetBatchSize = excelCleanSettings.ExcelCleanWorksheetBatchSize
        End Sub

        Public Property ExcelCleanWorksheetBatchSize As Integer Implements Settings.IExcelCleanSettings.ExcelCleanWorksheetBatchSize

    End Class

End Namespace
