' Ribbon updater that enables everything: it hands the injected state object to StateInfoHelper
' with True, then invalidates every control.
Namespace OfficeAddin
    Public Class LorviLinRibbonEnableAll(Of T)
        Implements IRibbonUpdater

        Private ReadOnly _stateInfo As T
        Private ReadOnly _controls As ILorviLinRibbonControls

        Public Sub New(stateInfo As T, controls As ILorviLinRibbonControls)
            _stateInfo = stateInfo
            _controls = controls
        End Sub

        ''' <summary>
        ''' Enable all buttons
        ''' </summary>
        Public Sub TryUpdateEnabling(forceDisable As Boolean) Implements IRibbonUpdater.TryUpdateEnabling
            ' forceDisable is ignored here, and exceptions are logged rather than thrown, so a
            ' failure never reaches the caller.
            Try
                EnableAllButtons()
            Catch ex As Exception
                Common.Logging.Log.[Error]("Error while updating ribbon", ex)
            End Try
        End Sub

        Private Sub EnableAllButtons()
            ' State is set before invalidation so that the ribbon's refreshed callbacks read the
            ' new values.
            StateInfoHelper.SetStateInfoBooleanProperties(_stateInfo, True)
            _controls.InvalidateAll()
        End Sub
    End Class
End Namespace
