' Lists the customization packages in the configured repository, drops incompatible ones, gives
' each an update status, and narrows a set of packages to those newer than the installed update.
' GetRepository picks a SharePoint repository for https paths and an intranet repository for other
' paths, and wraps that choice in a cloud repository when cloud storage is active. The public
' methods all feed from GetAllCompatibleCustomizations. Statuses are set in a fixed order: every
' package Old, then the newest Last, then the installed one Installed. FilterOutOldCustomizations
' works on a package set the caller passes in.
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Common.SharePoint.DocumentLibrary
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.Intranet
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.SharePoint
Imports LorviLin.Engine.Config.UpdateSystem.Controllers.LorviLinCloud

Namespace Config.UpdateSystem.Controllers.BackendControllers
    Public Class RepositoryChecker
        Private Const LogPrefix As String = "[ConfigUpdate]"

        Private Shared Function GetRepository() As Interfaces.ICustomizationRepository

            Dim repositoryPath As String = AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath
            Dim repositoryPathType As PathType = AccountSettings.EffectiveSettings.EffectiveSettings.Instance.CustomizationPathType
            ' A stored Unknown type is replaced by one worked out from the path text itself.
            If repositoryPathType = PathType.Unknown Then repositoryPathType = Helpers.PathHelper.ResolvePathType(repositoryPath)

            ' For a blank path this is Nothing, and the cloud repository is then built around
            ' Nothing.
            Dim clientSidePath = GetClientSideRepositoryPath(repositoryPath, repositoryPathType)

            If AccountSettings.EffectiveSettings.EffectiveSettings.Instance.ActivateCloudStorage Then
                Return New LorviLinCloudCustomizationRepository(clientSidePath)
            Else
                Return clientSidePath
            End If
        End Function

        Private Shared Function GetClientSideRepositoryPath(ByVal repositoryPath As String, ByVal repositoryPathType As PathType) As Interfaces.ICustomizationRepository
            ' Only blank paths give no repository; any path that is not https goes to the intranet
            ' repository.
            If String.IsNullOrWhiteSpace(repositoryPath) Then
                Return Nothing
            ElseIf Helpers.PathHelper.IsHttps(repositoryPath) Then
                Return New SharePointCustomizationRepository(SharePointService.Instance.SharePointContextFactory, repositoryPath, repositoryPathType)
            Else
                Return New IntranetCustomizationRepository(repositoryPath)
            End If
        End Function

        Private Shared Sub SetUpdateInfoStatus(ByVal customizations As List(Of CustomizationPackage))
            ' An empty list has to return here, because MarkTheMostRecentUpdate calls First, which
            ' throws on an empty sequence.
            If Not customizations.Any Then Return

            MarkEverythingOld(customizations)
            ' Installed is applied after Last, so a package that is both newest and installed ends
            ' up Installed.
            MarkTheMostRecentUpdate(customizations)
            MarkTheInstalledUpdate(customizations)

        End Sub

        Private Shared Sub MarkEverythingOld(ByVal customizations As List(Of CustomizationPackage))
            customizations.ForEach(Sub(p) p.Metadata.Status = UpdateInfoStatus.Old)
        End Sub

        Private Shared Sub MarkTheMostRecentUpdate(ByVal customizations As List(Of CustomizationPackage))
            ' OrderByDescending is stable, so when export dates tie, the earliest of them in the
            ' list is marked Last.
            With customizations.OrderByDescending(Function(p) p.Metadata.ExportDate).First()
                LogInfo($"Enumerate Updates: Latest update in repository: { .Metadata.ExportDate} (in ticks: { .Metadata.ExportDate.Ticks})")
                .Metadata.Status = UpdateInfoStatus.Last
            End With
        End Sub

        Private Shared Sub MarkTheInstalledUpdate(ByVal customizations As List(Of CustomizationPackage))
            Dim installedUpdate = NinjectHelpers.NinjectKernel.Get(Of ICustomizationRetrievalService)().GetInstalledUpdate()
            If installedUpdate Is Nothing Then Return

            ' The installed update is matched by equal ExportDate, not by object identity, and the
            ' first match wins.
            Dim localInstalledUpdate = customizations.FirstOrDefault(Function(c) c.Metadata.ExportDate = installedUpdate.ExportDate)
            If localInstalledUpdate Is Nothing Then Return

            localInstalledUpdate.Metadata.Status = UpdateInfoStatus.Installed
        End Sub

        ''' <summary>
        ''' Example: exports at t1&lt;t2&lt;t3&lt;t4 with t2 installed keeps t3 and t4. If t3 is
        ''' metadata-only, it stays followed by t4. If t4 is metadata-only, only t4 remains.
        ''' </summary>
        Public Shared Function FilterOutOldCustomizations(ByVal customizations As IEnumerable(Of CustomizationPackage)) As IEnumerable(Of CustomizationPackage)
            ' Nothing and an empty input both return a new empty list, never Nothing.
            If customizations Is Nothing OrElse Not customizations.Any() Then Return New List(Of CustomizationPackage)()
            Dim filteredCustomizations = customizations.ToList()

            ' If an installed update is found, keep only the customizations exported after it
            Dim installedUpdate As Customization = NinjectHelpers.NinjectKernel.Get(Of ICustomizationRetrievalService)().GetInstalledUpdate()
            If installedUpdate IsNot Nothing Then
                LogInfo($"Filtering out old customizations: Installed update found (exported on {installedUpdate.ExportDate})")
                filteredCustomizations = filteredCustomizations.Where(Function(c) c.Metadata.ExportDate > installedUpdate.ExportDate).ToList()
            End If

            ' Also installing rarely used metadata-only comes handy (i.e. when installing a RnD product)
            If filteredCustomizations.Any(Function(c) Not c.Metadata.ContainsCustomizationParts) Then
                ' The newest metadata-only package is picked from the set that is left after the
                ' installed-update filter.
                Dim metaDataOnlyCustomization = filteredCustomizations.Where(Function(c) Not c.Metadata.ContainsCustomizationParts).OrderByDescending(Function(c) c.Metadata.ExportDate).First()
                ' The strict comparison drops the chosen package itself, along with every older or
                ' equally dated package, metadata-only or not.
                filteredCustomizations = filteredCustomizations.Where(Function(c) c.Metadata.ExportDate > metaDataOnlyCustomization.Metadata.ExportDate).ToList()
                ' The package goes back in once it has been removed; the final OrderBy places it
                ' first, because it is older than everything kept.
                filteredCustomizations.Insert(0, metaDataOnlyCustomization)
            End If

            Return filteredCustomizations.OrderBy(Function(c) c.Metadata.ExportDate)
        End Function

        Private Shared Sub LogInfo(ByVal message As String)
            Log.Info($"{LogPrefix} {message}")
        End Sub

        Private Shared Sub LogError(ByVal message As String, Optional ex As Exception = Nothing)
            Log.Error($"{LogPrefix} {message}", ex)
        End Sub

        Private Shared Sub LogFatal(ByVal message As String, Optional ex As Exception = Nothing)
            Log.Fatal($"{LogPrefix} {message}", ex)
        End Sub

        Public Shared Async Function TryGetAllCompatibleCustomizationsAsync() As Task(Of IEnumerable(Of CustomizationPackage))

            ' Without an active license this returns Nothing without logging, the same result that
            ' callers get for a failed search.
            If Not Tools.Licensing.LicensingSystem.HasLicenseAndIsActivated(False) Then Return Nothing

            Try
                LogInfo($"Enumerate Updates: search repository: {AccountSettings.EffectiveSettings.EffectiveSettings.Instance.RepositoryPath}")

                ' The list comes back ordered by status value, not by export date.
                Return Await GetAllCompatibleCustomizationsWithUpdateInfoStatus()

            Catch ex As ServiceModel.ServiceActivationException
                LogError("Enumerate Updates: Error searching repository on web.", ex)
                Return Nothing

            Catch ex As Threading.ThreadAbortException
                LogError("Enumerate Updates: Thread aborted", ex)
                Return Nothing

            Catch ex As Exception
                LogFatal("Enumerate Updates: Error searching repository " + ex.ToString, ex)
                Return Nothing

            End Try
        End Function

        Public Shared Async Function GetLatestCompatibleCustomization() As Task(Of CustomizationPackage)
            Dim allCompatibleCustomizations As List(Of CustomizationPackage) = Await GetAllCompatibleCustomizationsWithUpdateInfoStatus()
            ' This call is outside any Try, so repository errors propagate. First throws when no
            ' package is Last or Installed, which happens when no compatible packages are found.
            Return allCompatibleCustomizations.First(Function(c) c.Metadata.Status = UpdateInfoStatus.Last OrElse c.Metadata.Status = UpdateInfoStatus.Installed)
        End Function

        Private Shared Async Function GetAllCompatibleCustomizationsWithUpdateInfoStatus() As Task(Of List(Of CustomizationPackage))
            Dim onlyCompatibleCustomizationsWithStatus As List(Of CustomizationPackage) = Await GetAllCompatibleCustomizations()
            RepositoryChecker.SetUpdateInfoStatus(onlyCompatibleCustomizationsWithStatus)
            ' OrderBy sorts by the underlying values of the UpdateInfoStatus enum.
            Return onlyCompatibleCustomizationsWithStatus.OrderBy(Function(p) p.Metadata.Status).ToList()
        End Function

        Private Shared Async Function GetAllCompatibleCustomizations() As Task(Of List(Of CustomizationPackage))
            Dim repository As Interfaces.ICustomizationRepository = RepositoryChecker.GetRepository()
            Dim customizations As List(Of CustomizationPackage) = Await repository.ListCustomizationsAsync()
            ' RemoveAll changes the list the repository returned, in place, rather than making a
            ' copy.
            customizations.RemoveAll(Function(c) Not c.Metadata.IsCompatible)
            Return customizations
        End Function
    End Class
End Namespace
