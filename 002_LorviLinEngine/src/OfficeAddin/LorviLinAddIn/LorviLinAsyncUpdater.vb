Imports System.Threading.Tasks
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.OfficeAddin.ApplicationSpecificUpdater
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Licensing
Imports LorviLin.Stats.Processing
Imports LorviLin.Stats.Tracking

Namespace OfficeAddin.LorviLinAddIn
    ''' <summary>
    ''' Runs what the add-in's start leaves to the background, without holding Office: the automatic
    ''' licence update (with the first-time automatic activation); once a licence is found, the
    ''' stats session, the sending of the stats earlier sessions kept and the auto-update; then the
    ''' update specific to the host application and the ribbon's enabling. A failure is logged, never
    ''' thrown to Office.
    ''' </summary>
    Public Class LorviLinAsyncUpdater
        Private ReadOnly _ribbonUpdater As IRibbonUpdater
        Private ReadOnly _applicationSpecificUpdater As Func(Of IApplicationSpecificUpdater)

        ''' <param name="applicationSpecificUpdater">Makes the host's updater when the update runs, so a
        ''' failure to make it is logged like the update's own.</param>
        Public Sub New(ribbonUpdater As IRibbonUpdater, applicationSpecificUpdater As Func(Of IApplicationSpecificUpdater))
            _ribbonUpdater = ribbonUpdater
            _applicationSpecificUpdater = applicationSpecificUpdater
        End Sub

        ''' <summary>Updates on the calling thread (Office objects belong to it).</summary>
        Public Sub Update(Optional forceDisable As Boolean = False)
            Try
                AutomaticActivation.LaunchLicenseUpdate()
                If LicensingSystem.HasLicenseAndIsActivated() Then StartLicensedSession()
                _applicationSpecificUpdater?.Invoke()?.Execute()
                _ribbonUpdater?.TryUpdateEnabling(forceDisable)
            Catch ex As Exception
                Log.Error("LorviLinAsyncUpdater: update failed", ex)
            End Try
        End Sub

        Private Shared Sub StartLicensedSession()
            StatsTracker.SignalSessionStart(Function() UserInfo.GetCurrentInstance(),
                                            Sub() SystemState.Instance.LastUsedDate = DateTime.Today)
            StatsProcessorFactory.Create(UserInfo.GetCurrentInstance()).ProcessAsync().FireAndForget(Sub(ex) Log.Error("Sending the stats failed", ex))
            AutoUpdaterRepository.AutoUpdaterInstance?.AutoUpdateAsync().FireAndForget(Sub(ex) Log.Error("Auto-update failed", ex))
        End Sub

        ''' <summary>Yields first, so the caller (Office's start-up) finishes before the update runs.</summary>
        Public Async Function UpdateAsync(Optional forceDisable As Boolean = False) As Task
            Await Task.Yield()
            Update(forceDisable)
        End Function
    End Class
End Namespace
