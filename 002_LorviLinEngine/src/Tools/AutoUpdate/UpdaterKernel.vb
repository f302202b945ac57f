' Bundles the folders, installer, download manager and update preparer that updaters share.
' UpdaterBase reads these settable properties on every access, so a value assigned later is seen
' by subclasses.
Namespace Tools.AutoUpdate
Public Class UpdaterKernel
    Public Property Folders As Common.AutoUpdate.Folders
    Public Property UpdateInstaller As UpdateInstaller
    Public Property DownloadManager As IDownloadManager
    Public Property UpdatePreparer As UpdatePreparer

    Public Sub New(ByVal folders As Common.AutoUpdate.Folders, ByVal updateInstaller As UpdateInstaller,
                   ByVal downloadManager As IDownloadManager, ByVal updatePreparer As UpdatePreparer)
        Me.Folders = folders
        Me.UpdateInstaller = updateInstaller
        Me.DownloadManager = downloadManager
        Me.UpdatePreparer = updatePreparer
    End Sub
End Class
End Namespace
