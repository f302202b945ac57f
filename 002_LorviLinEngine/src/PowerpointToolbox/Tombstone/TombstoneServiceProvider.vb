' Provides a lazily built, shared holder for the locally available tombstone databases and the
' content-provider service built over them. The first access to Instance runs the nested factory,
' which optionally starts BITS and processes pending download jobs, finds all databases through a
' shared duplicate detector, keeps those available locally, builds the service and then launches
' local database updates. Whether updates run is decided only once per application run by
' LaunchTombstoneUpdateOrNot; RefreshInstance just swaps in a new Lazy, so later rebuilds find,
' filter and wrap databases without touching BITS or updates.
Imports System.IO
Imports LorviLin.Common
Imports LorviLin.Common.Processes
Imports LorviLin.ContentRepository
Imports LorviLin.ContentRepository.Bits
Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.ContentRepository.Tombstone.Services
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.LibraryV2.LibraryRoots
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.Tools

Namespace PowerpointToolbox.Tombstone


Public NotInheritable Class TombstoneServiceProvider

    ''' <summary>
    ''' Replaced by RefreshInstance; because Lazy caches a factory exception, a failed build keeps
    ''' throwing from Instance until the next refresh.
    ''' </summary>
    Private Shared _lazyInstance As Lazy(Of TombstoneServiceProvider)
    Public Shared ReadOnly Property Instance As TombstoneServiceProvider
        Get
            Return _lazyInstance.Value
        End Get
    End Property


    ''' <summary>
    ''' Cleared for good after the first update decision, whatever its outcome.
    ''' </summary>
    Private Shared _canStillUpdateTombstones As Boolean = True
    Shared Sub New()
        ' Ensures _lazyInstance exists before the first read of Instance.
        RefreshInstance()
    End Sub

#Region "Dependency Injection"

    Private Class TombstoneServiceProviderFactory
        Sub New()
        End Sub
        Public Function Build(updateTombstoneDatabases As Boolean) As TombstoneServiceProvider
            Try
                If updateTombstoneDatabases Then
                    ' Failure to start BITS is only logged; database discovery and the provider
                    ' build still go ahead.
                    If Common.Bits.BitsService.StartBits() Then
                        TombstoneBitsManager.Instance.ProcessJobs()
                        Common.Logging.Log.Info("[TombstoneUpdate] Processed BitsJobs (if any)")
                    Else
                        Common.Logging.Log.Error("[TombstoneUpdate] Bits service not started, cannot download tombstone updates from LOCAL libraries. (libraries on SharePoint are not impacted)")
                    End If
                End If
                ' The same detector instance goes to the finder and to the provider, so duplicates
                ' noticed while finding databases can be reported later by
                ' ThrowIfLibrariesContainDuplicatedDatabases.
                Dim databaseDuplicateDetector As New DatabaseDuplicateDetector()

                Dim databaseFinder = BuildDatabaseFinder(databaseDuplicateDetector)
                Dim allDatabases = databaseFinder.GetDatabases()
                Dim availableDatabases = allDatabases.Where(Function(db) db.AvailableLocally).ToList()
                Dim tombstoneService = ServiceProvider.GetTombstoneService(availableDatabases)
                Dim result = New TombstoneServiceProvider(databaseDuplicateDetector, availableDatabases, tombstoneService)


                If updateTombstoneDatabases Then
                    'update
                    Tombstone.TombstoneDatabasesUpdater.LaunchLocalDatabasesUpdate(allDatabases)
                    Common.Logging.Log.Info("[TombstoneUpdate] Launched Database updates (if any)")
                End If
                Return result
            Catch ex As Exception
                Common.Logging.Log.Fatal(String.Format("Couldn't create {0}", NameOf(TombstoneServiceProvider)), ex)
                If updateTombstoneDatabases Then
                    Common.Logging.Log.Error("[TombstoneUpdate] potential failure")
                End If
                ' The error is logged and rethrown, so callers of Instance see the original
                ' exception.
                Throw
            End Try
        End Function

        Private Shared Function BuildDatabaseFinder(databaseDuplicateDetector As DatabaseDuplicateDetector) As DatabaseFinder
            Dim defaultFolderInfo = New DirectoryInfo(TombstonePaths.ToFolderInConfig)
            Dim localTombstoneFolderInfo = New DirectoryInfo(TombstonePaths.ToLocalFolder)
            Dim libraryRootProvider As ILibraryRootsController = Tools.NinjectHelpers.NinjectKernel.Get(Of ILibraryRootsController)()
            Dim libraryRoots As IEnumerable(Of ILibraryRoot) = libraryRootProvider.GetLibraryRoots()

            Return New DatabaseFinder(defaultFolderInfo, localTombstoneFolderInfo, libraryRoots, databaseDuplicateDetector)
        End Function
    End Class

#End Region


    Public ReadOnly Property AvailableDatabases As List(Of ITombstoneDatabase)

    Public ReadOnly Property ContentProviderService As ICompositeContentProviderService


    Private ReadOnly _databaseDuplicateDetector As DatabaseDuplicateDetector

    Private Sub New(databaseDuplicateDetector As DatabaseDuplicateDetector, availableDatabases As List(Of ITombstoneDatabase), contentProviderService As ICompositeContentProviderService)
        _databaseDuplicateDetector = databaseDuplicateDetector
        Me.AvailableDatabases = availableDatabases
        Me.ContentProviderService = contentProviderService
    End Sub

    Public Sub ThrowIfLibrariesContainDuplicatedDatabases()
        _databaseDuplicateDetector.ThrowIfDuplicatesFound()
    End Sub

    Public Shared Sub RefreshInstance()
        _lazyInstance = New Lazy(Of TombstoneServiceProvider)(AddressOf BuildTombstoneServiceProvider)
    End Sub

    Private Shared Function LaunchTombstoneUpdateOrNot() As Boolean
        Try
            If _canStillUpdateTombstones = False Then
                Return False
            End If
            If _lazyInstance.IsValueCreated = True Then
                Return False
            End If
            If Engine.IsPowerPoint = False Then
                Return False
            End If
            Dim multiUserInstall As Boolean = Common.Config.FileSystem.IsSingleUserInstall() OrElse String.IsNullOrEmpty(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ContentLocation)
            ' Updates run only when exactly one PowerPoint process is counted; a count of zero
            ' also means no update.
            Dim openPowerPointInstancesCount As Integer = OfficeProcesses.GetOfficeProcesses(Common.Enums.OfficeAppType.PowerPoint, False, multiUserInstall).Count
            ' If the user is currently working on several PowerPoint instances, we don't want the same file to be loaded twice
            If openPowerPointInstancesCount <> 1 Then
                Common.Logging.Log.Info("[TombstoneUpdate] Several instances of PowerPoint detected => do not update")
                Return False
            End If
            Return True
        Finally
            ' Runs on every exit path, including early returns and exceptions, so the decision is
            ' made at most once.
            _canStillUpdateTombstones = False
        End Try
    End Function

    Private Shared Function BuildTombstoneServiceProvider() As TombstoneServiceProvider
        Dim factory As New TombstoneServiceProviderFactory()
        ' The update decision is taken inside the Lazy factory, so it happens on the first
        ' Instance access after each refresh.
        Return factory.Build(LaunchTombstoneUpdateOrNot())
    End Function
End Class
End Namespace
