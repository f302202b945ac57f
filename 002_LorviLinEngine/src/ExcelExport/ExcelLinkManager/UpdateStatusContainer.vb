' Three update states: not updated, updated successfully, or updated with issues.
Namespace ExcelExport.ExcelLinkManager
Public Enum UpdateStatusContainer

    NotUpdated
    UpdatedSuccessfully
    UpdatedWithIssues

End Enum
End Namespace
