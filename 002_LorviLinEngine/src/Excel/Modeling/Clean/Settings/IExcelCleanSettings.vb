Namespace Excel.Modeling.Clean.Settings
    ''' <summary>How the clean works through a workbook: how many worksheets it crops before it reopens the file.</summary>
    Public Interface IExcelCleanSettings
        Property ExcelCleanWorksheetBatchSize As Integer
    End Interface
End Namespace
