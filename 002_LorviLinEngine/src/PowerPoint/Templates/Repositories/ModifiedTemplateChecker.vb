' Classifies a template by its backup: an existing non-empty backup means modified, an existing
' empty backup means new, and no backup means neither. Each call creates a fresh backup object
' through the factory.
Imports LorviLin.Engine.PowerpointToolbox.Templates

Namespace PowerPoint.Templates.Repositories
Public Class ModifiedTemplateChecker

    Private ReadOnly _templateBackupFactory As ITemplateBackupFactory

    Public Sub New(templateBackupFactory As ITemplateBackupFactory)
        _templateBackupFactory = templateBackupFactory
    End Sub

    Friend Function HasTemplateBeenModified(template As Template) As Boolean
        Dim templateBackup = _templateBackupFactory.Create(template)
        Return templateBackup.Exists AndAlso Not templateBackup.IsEmpty()
    End Function

    Friend Function IsTemplateNew(template As Template) As Boolean
        Dim templateBackup = _templateBackupFactory.Create(template)
        Return templateBackup.Exists AndAlso templateBackup.IsEmpty()
    End Function

End Class
End Namespace
