Imports LorviLin.Common.Config
Imports LorviLin.Engine.Config.AccountSettings.EffectiveSettings
Imports LorviLin.Engine.Config.LocalSettings

Namespace OfficeAddin
    ''' <summary>
    ''' The toggles of the debug Endpoints menu. The five environment buttons choose the services'
    ''' target environment (exactly one is pressed); the check-licence, download-account-settings and
    ''' send-stats buttons switch those calls on or off. Everything is kept in the user and effective
    ''' settings, so the choice survives a restart.
    ''' </summary>
    Public Class EndpointsRibbonActivation
        Private ReadOnly _environmentsByControlId As Dictionary(Of String, TargetEnvironment)
        Private ReadOnly _controls As CommonRibbonControls

        Public Sub New(controls As CommonRibbonControls)
            _controls = controls
            _environmentsByControlId = New Dictionary(Of String, TargetEnvironment) From {
                {controls.EndpointsProductionButton.ControlID, TargetEnvironment.Production},
                {controls.EndpointsProduction2Button.ControlID, TargetEnvironment.Production2},
                {controls.EndpointsTestingButton.ControlID, TargetEnvironment.Testing},
                {controls.EndpointsDevelopButton.ControlID, TargetEnvironment.Develop},
                {controls.EndpointsLocalButton.ControlID, TargetEnvironment.Local}
            }
        End Sub

        ''' <summary>
        ''' Pressing an environment button switches to it (releasing it does nothing: one environment
        ''' is always chosen); the other toggles follow pressed.
        ''' </summary>
        Public Sub ChangeEndpointActivationState(control As Microsoft.Office.Core.IRibbonControl, pressed As Boolean)
            Dim environment As TargetEnvironment
            If _environmentsByControlId.TryGetValue(control.Id, environment) Then
                If pressed Then UserSettings.Instance.TargetEnvironment = environment
            ElseIf control.Id = _controls.EndpointsCheckLicenseButton.ControlID Then
                UserSettings.Instance.DoNotCheckLicenseServer = Not pressed
            ElseIf control.Id = _controls.EndpointsDownloadAccountSettingsButton.ControlID Then
                UserSettings.Instance.DownloadAccountSettings = pressed
            ElseIf control.Id = _controls.EndpointsSendStatsButton.ControlID Then
                EffectiveSettings.Instance.DeactivateUsageStats = Not pressed
            End If
        End Sub

        Public Function IsEndpointActivated(control As Microsoft.Office.Core.IRibbonControl) As Boolean
            Dim environment As TargetEnvironment
            If _environmentsByControlId.TryGetValue(control.Id, environment) Then
                Return UserSettings.Instance.TargetEnvironment = environment
            ElseIf control.Id = _controls.EndpointsCheckLicenseButton.ControlID Then
                Return Not UserSettings.Instance.DoNotCheckLicenseServer
            ElseIf control.Id = _controls.EndpointsDownloadAccountSettingsButton.ControlID Then
                Return UserSettings.Instance.DownloadAccountSettings
            ElseIf control.Id = _controls.EndpointsSendStatsButton.ControlID Then
                Return Not EffectiveSettings.Instance.DeactivateUsageStats
            End If
            Return False
        End Function
    End Class
End Namespace
