' Routes each ribbon enabling request to one of two injected updaters and passes forceDisable
' through unchanged.
Namespace OfficeAddin
    Public Class DeactivateRibbonEnablingDecorator
        Implements IRibbonUpdater

        Private ReadOnly _ribbonUpdater As IRibbonUpdater
        Private ReadOnly _ribbonEnableAll As IRibbonUpdater

        Public Sub New(ribbonUpdater As IRibbonUpdater, ribbonEnableAll As IRibbonUpdater)
            _ribbonUpdater = ribbonUpdater
            _ribbonEnableAll = ribbonEnableAll
        End Sub

        ''' <summary>
        ''' Enable all buttons if configuration indicates to not manage buttons enabling
        ''' </summary>
        Public Sub TryUpdateEnabling(forceDisable As Boolean) Implements IRibbonUpdater.TryUpdateEnabling
            ' The user setting is read on every call, so turning it on or off switches between the
            ' enable-all updater and the regular one at the next update, with no rebuild.
            If LorviLin.Engine.Config.LocalSettings.UserSettings.Instance.DeactivateRibbonEnabling Then
                _ribbonEnableAll.TryUpdateEnabling(forceDisable)
            Else
                _ribbonUpdater.TryUpdateEnabling(forceDisable)
            End If
        End Sub
    End Class
End Namespace
