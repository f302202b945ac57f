' Reports an export's last destination: its type, details, and whether a file path was saved.
Namespace ImportExcel.LorviLinLink
    Public Interface IExportLastDestination
        Function GetDestinationType() As ExportDestination

        Function GetDestinationInfo() As String

        Function HasSavedFilePath() As Boolean

        ReadOnly Property FilePath As String

    End Interface
End Namespace
