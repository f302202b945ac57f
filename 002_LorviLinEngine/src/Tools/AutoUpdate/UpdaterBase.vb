' Base class for updaters. It exposes the folders, installer, download manager and preparer held
' by a shared UpdaterKernel to subclasses, reading each from the kernel on every access. It also
' offers binary switching and cancellation of any running download job.
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports Folders = LorviLin.Common.AutoUpdate.Folders

Namespace Tools.AutoUpdate
Public MustInherit Class UpdaterBase
    Implements IUpdater

    Private ReadOnly _updaterKernel As UpdaterKernel

    Protected ReadOnly Property Folders As Folders
        Get
            Return _updaterKernel.Folders
        End Get
    End Property

    Protected ReadOnly Property UpdateInstaller As UpdateInstaller
        Get
            Return _updaterKernel.UpdateInstaller
        End Get
    End Property

    Protected ReadOnly Property DownloadManager As IDownloadManager
        Get
            Return _updaterKernel.DownloadManager
        End Get
    End Property

    Protected ReadOnly Property UpdatePreparer As UpdatePreparer
        Get
            Return _updaterKernel.UpdatePreparer
        End Get
    End Property

    Protected Sub New(ByVal updaterKernel As UpdaterKernel)
        _updaterKernel = updaterKernel
    End Sub

    Public Sub SaferSwitchBinaries() Implements IUpdater.SaferSwitchBinaries
        ' Delegates to the installer's TrySwitchBinaries.
        UpdateInstaller.TrySwitchBinaries()
    End Sub

    Protected Sub KillExistingBitsJobs()
        Log.Info("Killing already existing jobs if any")
        ' With no download manager, nothing is cancelled; the reason text passed along is "Force
        ' Update".
        DownloadManager?.TryCancel("Force Update")
    End Sub
End Class
End Namespace
