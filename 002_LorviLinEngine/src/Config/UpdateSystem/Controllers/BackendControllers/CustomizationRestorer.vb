Imports System.IO

Namespace Config.UpdateSystem.Controllers.BackendControllers
    ''' <summary>
    ''' Keeps a copy of the installed customization so a failed install can be undone.
    ''' </summary>
    Public Class CustomizationRestorer

        ''' <summary>
        ''' Copies the config folder into the install recycle bin and returns the copy's path.
        ''' </summary>
        Public Shared Function BackUpExistingCustomization() As String
            Return InstallFolderRecycleBin.BackupFolder(Common.Config.FileSystem.Config(True), True)
        End Function

        ''' <summary>
        ''' Puts the backup back in place of the config folder, whose current content is staged for
        ''' deletion.
        ''' </summary>
        Public Shared Sub RestoreConfig(backupPath As String)
            Dim configFolder As New DirectoryInfo(Common.Config.FileSystem.Config(True))
            If configFolder.Exists Then
                InstallFolderRecycleBin.StageForDeletionOrDeleteIfFailed(configFolder)
            End If
            InstallFolderRecycleBin.RestoreFolder(backupPath, configFolder.FullName)
        End Sub

    End Class
End Namespace
