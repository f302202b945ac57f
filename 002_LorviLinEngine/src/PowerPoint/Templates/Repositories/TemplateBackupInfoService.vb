' Loads a template's saved TemplateDTO from TemplateInfoBackup.json in the backup folder that
' TemplateBackup derives from the template folder path. Returns Nothing when that file is absent,
' and the repository readers filter Nothing out of deleted-template results.
Imports LorviLin.Common.Serialization

Namespace PowerPoint.Templates.Repositories
Public Class TemplateBackupInfoService

    Friend Function GetTemplateInfoBackup(templateFolderPath As String) As PowerpointToolbox.Templates.TemplateDTO
        Dim templatesSerializationService = New JsonFileSerializationService()
        Dim backupFolder = PowerpointToolbox.Templates.TemplateBackup.GetBackupFolderPath(templateFolderPath)
        Dim templateInfosBackupFilePath = IO.Path.Combine(backupFolder, "TemplateInfoBackup.json")
        Dim templateInfosBackupFile = New IO.FileInfo(templateInfosBackupFilePath)

        If Not templateInfosBackupFile.Exists Then
            Return Nothing
        End If

        Return templatesSerializationService.LoadFrom(Of PowerpointToolbox.Templates.TemplateDTO)(templateInfosBackupFilePath)
    End Function

End Class
End Namespace
