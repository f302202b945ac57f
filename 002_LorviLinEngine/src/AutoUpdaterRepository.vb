' Builds the auto-update components once per process and exposes them through shared properties. A
' single UpdaterKernel, made of folders, an installer, a download manager and an update preparer,
' is built on first demand and shared by the AutoUpdater and the UpdateForcer. Each Lazy wrapper
' runs its factory only once, so later reads return the same object. The two Try factories return
' Nothing after logging a failure, and that Nothing is what every later read gets.
Imports Ninject
Imports LorviLin.Common.AutoUpdate
Imports LorviLin.Common.Bits
Imports LorviLin.Common.Logging
Imports LorviLin.Common.OnlineFileStorage.DownloadManager
Imports LorviLin.ContentRepository.Bits
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.AutoUpdate.Certificates
Imports LorviLin.Engine.Tools.AutoUpdate.LocalNetworkUpdate
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate

Public Class AutoUpdaterRepository

    Private Shared ReadOnly Property LazyAutoUpdater As New Lazy(Of IAutoUpdater)(AddressOf TryCreateAutoUpdater)

    Private Shared ReadOnly Property LazyUpdateForcer As New Lazy(Of IUpdateForcer)(AddressOf TryCreateUpdateForcer)

    ''' <summary>
    ''' Both updater factories read the kernel through this wrapper, so they share one kernel. If
    ''' CreateUpdaterKernel throws, the default Lazy mode caches the exception and rethrows it on
    ''' each access, which the Try factories then catch.
    ''' </summary>
    Private Shared ReadOnly Property LazyUpdaterKernel As New Lazy(Of UpdaterKernel)(AddressOf CreateUpdaterKernel)

    Private Shared ReadOnly Property LazyLocalLorviLinPlusUpdater As New Lazy(Of LocalLorviLinPlusUpdater)(AddressOf CreateLorviLinPlusUpdater)

    Public Shared ReadOnly Property AutoUpdaterInstance As IAutoUpdater
        Get
            Return LazyAutoUpdater.Value
        End Get
    End Property

    Public Shared ReadOnly Property UpdateForcerInstance As IUpdateForcer
        Get
            Return LazyUpdateForcer.Value
        End Get
    End Property

    Private Shared ReadOnly Property UpdaterKernel As UpdaterKernel
        Get
            Return LazyUpdaterKernel.Value
        End Get
    End Property


    ''' <summary>
    ''' Touching UpdaterKernel here may build the kernel first. Any failure during construction is
    ''' logged as fatal, and Nothing is cached as the instance.
    ''' </summary>
    Private Shared Function TryCreateAutoUpdater() As IAutoUpdater
        Try
            ' This local-file download manager is separate from the kernel's own download manager.
            ' It still completes through the same installer's RunOnDownloadOver.
            Dim sharePointDownloadManager As LocalFileDownloadManager = CreateSharePointDownloadManager(UpdaterKernel.UpdateInstaller)

            Return New AutoUpdater(UpdaterKernel, sharePointDownloadManager)
        Catch ex As Exception
            Log.Fatal("Unexpected failure", ex)
            Return Nothing
        End Try
    End Function

    Private Shared Function TryCreateUpdateForcer() As IUpdateForcer
        Try
            Return New UpdateForcer(UpdaterKernel)
        Catch ex As Exception
            Log.Fatal("Unexpected failure", ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The installer is built before the download manager because every download manager is given
    ''' the installer's RunOnDownloadOver as its completion callback.
    ''' </summary>
    Private Shared Function CreateUpdaterKernel() As UpdaterKernel
        Dim folders As Folders = CreateFolders()
        Dim updateInstaller As UpdateInstaller = CreateUpdateInstaller(folders)
        Dim downloadManager As IDownloadManager = CreateDownloadManager(updateInstaller)
        Dim updatePreparer As UpdatePreparer = CreateUpdatePreparer(folders)

        Return New UpdaterKernel(folders, updateInstaller, downloadManager, updatePreparer)
    End Function

    Private Shared Function CreateUpdateInstaller(folders As Folders) As UpdateInstaller
        Return New UpdateInstaller(folders)
    End Function

    Private Shared Function CreateFolders() As Folders
        Return New Folders(Common.Config.FileSystem.InstallFolder, AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath)
    End Function

    Private Shared Function CreateDownloadManager(updateInstaller As UpdateInstaller) As IDownloadManager
        ' The setting is negated. For example, DoNotUseLegacyBITS = False gives useBITS = True,
        ' which selects the BITS manager.
        Dim useBITS As Boolean = Not AccountSettings.EffectiveSettings.EffectiveSettings.Instance.DoNotUseLegacyBITS
        Log.Info($"[AutoUpdate] Use BITS ? {useBITS}")
        If useBITS Then
            ' BITS completion is routed through a job-state processor, while the web manager takes
            ' the callback directly. Either path ends in the installer.
            Dim onAfterCompleteJobStateProcessor = New OnAfterCompleteJobStateProcessor(AddressOf updateInstaller.RunOnDownloadOver)
            Return New Tools.AutoUpdate.BitsManager(onAfterCompleteJobStateProcessor)

        Else
            Return New Tools.AutoUpdate.WebDownloadManager(AddressOf updateInstaller.RunOnDownloadOver)
        End If
    End Function

    Private Shared Function CreateSharePointDownloadManager(updateInstaller As UpdateInstaller) As LocalFileDownloadManager
        Return New LocalFileDownloadManager(AddressOf updateInstaller.RunOnDownloadOver)
    End Function

    <DebuggerNonUserCode>
    Private Shared Function CreateUpdatePreparer(folders As Folders) As UpdatePreparer
        ' The web finder is added before the Try, so the preparer always has at least this finder
        ' even if the local one cannot be created.
        Dim updateFinders As New List(Of IUpdateFinder)
        updateFinders.Add(Tools.NinjectHelpers.NinjectKernel.Get(Of WebUpdateFinder)())

        Try
            ' When the repository path is a Google Drive File Stream path, no finder is added for
            ' the local source folder.
            Dim useRepositoryAsDllRepository As Boolean = Tools.CommonTools.IsGoogleDriveFileStreamPath(AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath)

            If Not useRepositoryAsDllRepository Then updateFinders.Add(New UpdateFinder(folders.Source, Tools.NinjectHelpers.NinjectKernel.Get(Of IAutoUpdateCertificateFinder)))
        Catch ex As Exception
            ' The failure is only logged. The preparer is still built with the web finder alone.
            Log.Error("Couldn't create local update finder", ex)
        End Try

        Return New UpdatePreparer(updateFinders)
    End Function

    Public Shared ReadOnly Property LocalLorviLinPlusUpdater As LocalLorviLinPlusUpdater
        Get
            Return LazyLocalLorviLinPlusUpdater.Value
        End Get
    End Property

    Private Shared Function CreateLorviLinPlusUpdater() As LocalLorviLinPlusUpdater
        ' CreateFolders runs again here, so this updater gets a new Folders object rather than the
        ' kernel's one. It is built from the same install folder and repository path.
        Return New LocalLorviLinPlusUpdater(CreateFolders.Source, Common.Config.FileSystem.InstallFolder)
    End Function
End Class
