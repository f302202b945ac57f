' Reads the CSV file at a path into a list of ItemMembersValueByName records.
Namespace PowerPoint.TemplateWizard.ContentProviders
    Public Interface ICsvFileReader
        Function GetValuesFromCsvFile(filePath As String) As List(Of ItemMembersValueByName)
    End Interface
End Namespace
