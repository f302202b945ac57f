' Backup of one template: check whether it exists or is empty, create it or an empty folder, and
' restore the template from it.
Namespace PowerpointToolbox.Templates
Public Interface ITemplateBackup
    ReadOnly Property Exists As Boolean
    Sub CreateBackupIfNotExists()
    Sub CreateEmptyBackupFolder()
    Sub RestoreTemplate()
    Function IsEmpty() As Boolean
End Interface
End Namespace
