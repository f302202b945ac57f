Namespace Excel.Modeling.Clean.Settings
    ''' <summary>
    ''' The settings the Excel clean reads: how many worksheets one pass of the crop action handles.
    ''' The user settings implement it; ExcelCleanSettingsDTO carries a copy to the clean process.
    ''' </summary>
    Public Interface IExcelCleanSettings
        Property ExcelCleanWorksheetBatchSize As Integer
    End Interface
End Namespace
