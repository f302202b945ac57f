' Moves a configuration folder's .git directory aside through InstallFolderRecycleBin and later
' puts it back. Backup must run before Restore, and the stored backup path is the only state the
' two share.
Namespace Config.UpdateSystem.Controllers.BackendControllers

    Public Class CustomizationGitFolderRestorer

        Private ReadOnly _gitFolderPath As String
        Private _gitBackupPath As String

        Public Sub New(config As String)
            _gitFolderPath = IO.Path.Combine(config, ".git")
        End Sub

        Public Sub Backup()
            If Not IO.Directory.Exists(_gitFolderPath) Then
                Return
            End If

            _gitBackupPath = InstallFolderRecycleBin.BackupFolder(_gitFolderPath, False)
        End Sub

        Public Sub Restore()
            ' If Backup never ran or found no .git folder, _gitBackupPath is Nothing,
            ' Directory.Exists returns False, and Restore does nothing.
            If Not IO.Directory.Exists(_gitBackupPath) Then
                Return
            End If

            InstallFolderRecycleBin.RestoreFolder(_gitBackupPath, _gitFolderPath)
            ' Clearing the path makes a second Restore call a no-op.
            _gitBackupPath = Nothing
        End Sub

    End Class

End Namespace
