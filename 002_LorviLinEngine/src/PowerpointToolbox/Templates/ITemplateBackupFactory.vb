' Creates the backup object for a given template.
Namespace PowerpointToolbox.Templates
Public Interface ITemplateBackupFactory
    Function Create(template As Template) As ITemplateBackup
End Interface
End Namespace
