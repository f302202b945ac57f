' Supplies the two tombstone root paths. The local folder comes from one shared content manager
' created once with the type, and the config path comes from the file-system settings.
Imports LorviLin.Common.Config
Imports LorviLin.Engine.Config.LocalSettings

Namespace PowerpointToolbox.Tombstone

Public Class TombstonePaths

    Private Shared ReadOnly ContentManager As ILocalContentManager = New LocalContentManager()

    Public Shared ReadOnly Property ToLocalFolder As String
        Get
            Return ContentManager.TombstoneDirectory.FullName
        End Get
    End Property

    Public Shared ReadOnly Property ToFolderInConfig As String
        Get
            Return FileSystem.DefaultTombstonePathInConfig
        End Get
    End Property
End Class
End Namespace
