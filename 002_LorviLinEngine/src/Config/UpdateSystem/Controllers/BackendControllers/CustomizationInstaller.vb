Imports System.IO
Imports LorviLin.Engine.Tools

Namespace Config.UpdateSystem.Controllers.BackendControllers
    ''' <summary>
    ''' Replaces the config folder's content with an unpacked customization.
    ''' </summary>
    Public Class CustomizationInstaller

        ''' <summary>
        ''' True when a file of the config folder is read-only, so the install could not overwrite it.
        ''' </summary>
        Public Shared Function CheckIfReadOnly() As Boolean
            Dim configFolder As New DirectoryInfo(Common.Config.FileSystem.Config(True))
            Return configFolder.Exists AndAlso configFolder.EnumerateFiles("*", SearchOption.AllDirectories).Any(Function(file) file.IsReadOnly)
        End Function

        ''' <summary>
        ''' extractFolder is the unpacked folder, or its name under PendingUpdates. The config
        ''' folder's .git repository is kept; the unpacked folder is staged for deletion afterwards.
        ''' </summary>
        Public Shared Sub Install(customization As Customization, extractFolder As String)
            Dim configPath = Common.Config.FileSystem.Config(True)
            Dim sourceFolder As New DirectoryInfo(Path.Combine(Common.Config.FileSystem.PendingUpdates.FullName, extractFolder))
            Dim gitFolderRestorer As New CustomizationGitFolderRestorer(configPath)
            gitFolderRestorer.Backup()
            InstallFolderRecycleBin.StageForDeletionOrDeleteIfFailed(New DirectoryInfo(configPath))
            CommonTools.DirectoryCopy(sourceFolder.FullName, configPath)
            gitFolderRestorer.Restore()
            customization.TryClean()
            InstallFolderRecycleBin.StageForDeletionOrDeleteIfFailed(sourceFolder)
        End Sub

    End Class
End Namespace
