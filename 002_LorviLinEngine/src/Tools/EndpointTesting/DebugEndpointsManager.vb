' Resets the endpoint-related settings to fixed defaults and, after a delay, warns the user when
' the current settings differ from those defaults. ResetEndpoints writes the defaults into the
' local user settings and the effective account settings. It then clears the update channel, but
' only in a debug environment, and refreshes the menu of the debug pane given through
' SetCurrentLogPane. PrepareDisplayingWarningsForEndpointSettings returns at once and runs the
' comparison later in a continuation; any exception there is logged and not propagated. The pane
' reference is shared state, so SetCurrentLogPane has to run before ResetEndpoints for the menu
' refresh to happen.
Imports LorviLin.Common.Config

Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Tools.AutoUpdate.WebUpdate
Imports LorviLin.Engine.Tools.Debugging

Namespace Tools.EndpointTesting
Partial Public Class DebugEndpointsManager
    ''' <summary>
    ''' These defaults are both the values ResetEndpoints writes back and the baseline
    ''' SetWarningForEndpoints compares against, so changing one constant changes both behaviours.
    ''' </summary>
    Private Const DefaultTargetEnvironment As TargetEnvironment = TargetEnvironment.Production

    Private Const DefaultDeactivateStats As Boolean = False
    Private Const DefaultDoNotCheckLicenseServer As Boolean = False
    Private Const DefaultDownloadAccountSettings As Boolean = True
    Private Const DefaultDebugUpdateChannel As UpdateChannel = UpdateChannel.None
    ''' <summary>
    ''' Stays Nothing until SetCurrentLogPane is called; ResetDebugUpdateChannel then skips the menu
    ''' refresh.
    ''' </summary>
    Private Shared _currentLogPane As DebugPane

    Public Shared Sub ResetEndpoints()
        LocalSettings.UserSettings.Instance.TargetEnvironment = DefaultTargetEnvironment
        Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.DeactivateUsageStats = DefaultDeactivateStats
        LocalSettings.UserSettings.Instance.DownloadAccountSettings = DefaultDownloadAccountSettings
        LocalSettings.UserSettings.Instance.DoNotCheckLicenseServer = DefaultDoNotCheckLicenseServer
        ResetDebugUpdateChannel()
    End Sub

    Private Shared Sub ResetDebugUpdateChannel()
        ' Outside a debug environment the update channel is left exactly as it is.
        If Not EnvironmentDetector.Debug Then Return

        Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.UpdateChannel = UpdateChannel.None
        If _currentLogPane Is Nothing Then Return

        _currentLogPane.SetUpdateChannelMenu(True)
    End Sub

    Public Shared Sub SetCurrentLogPane(currentLogPane As DebugPane)
        _currentLogPane = currentLogPane
    End Sub

    Public Shared Sub PrepareDisplayingWarningsForEndpointSettings()
        ' The method returns immediately; the check runs in a continuation only after 5000 ms have
        ' elapsed.
        Dim taskToWaitFor As Threading.Tasks.Task = Threading.Tasks.Task.Delay(5000)
        taskToWaitFor.ContinueWith(Sub()
                                       Try
                                           SetWarningForEndpoints()
                                       Catch ex As Exception
                                           Log.Error("Error during Endpoints verification.", Nothing, "PrepareDisplayingWarningsForEndpointSettings")
                                       End Try

                                   End Sub)
    End Sub

    ''' <summary>
    ''' Warns when an endpoint setting differs from the defaults declared above.
    ''' </summary>
    Private Shared Sub SetWarningForEndpoints()
        Dim warnings As New List(Of String)
        If LocalSettings.UserSettings.Instance.TargetEnvironment <> DefaultTargetEnvironment Then warnings.Add($"TargetEnvironment = {LocalSettings.UserSettings.Instance.TargetEnvironment}")
        ' For the Boolean settings a mismatch means the current value is the negation of the
        ' default, so printing Not default shows the actual value: default False and current True
        ' gives "DeactivateUsageStats = True".
        If Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance.DeactivateUsageStats <> DefaultDeactivateStats Then warnings.Add($"DeactivateUsageStats = {Not DefaultDeactivateStats}")
        If LocalSettings.UserSettings.Instance.DownloadAccountSettings <> DefaultDownloadAccountSettings Then warnings.Add($"DownloadAccountSettings = {Not DefaultDownloadAccountSettings}")
        If LocalSettings.UserSettings.Instance.DoNotCheckLicenseServer <> DefaultDoNotCheckLicenseServer Then warnings.Add($"DoNotCheckLicenseServer = {Not DefaultDoNotCheckLicenseServer}")
        ' When every setting matches its default, nothing is logged and no dialog appears.
        If warnings.Count = 0 Then Return

        Dim message = "Endpoint settings differ from the defaults:" & vbCrLf & String.Join(vbCrLf, warnings)
        Log.Warning(message)
        ' The same text is both logged as a warning and shown in an exclamation message box.
        Common.UserDialog.ShowMsgBox(message, MsgBoxStyle.Exclamation)
    End Sub

End Class
End Namespace
