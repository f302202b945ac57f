' Opens the tombstone settings window as a modal dialog with an owner.
Option Explicit On
Option Strict On

Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.Tombstone.Settings
Class Settings

    Friend Shared Sub EditDatabaseSettings()
        Dim reqExtWin As New LorviLin.Engine.PowerpointToolbox.Tombstone.Settings.XAML.EditTombstoneSettingsWindow
        reqExtWin.SaferShowDialogWithOwner
    End Sub

End Class
End Namespace
