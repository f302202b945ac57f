' Exposes the preview-mode switch for a settings tab, reading and writing the shared SystemState
' flag directly. The flag's value at construction is kept in BaseValue, and RestartNeeded reports
' whether the current choice differs from it. Each change also invalidates the ribbon when one
' exists and records a stats action.
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.OfficeAddin
Imports LorviLin.Stats.Tracking

Namespace Settings.ViewModels
    Public Class PreviewTabViewModel
        Inherits NotifyPropertyChangedBase
        Private Property BaseValue As Boolean

        Private _restartNeeded As Boolean

        Public Property RestartNeeded As Boolean
            Get
                Return _restartNeeded
            End Get
            Set(value As Boolean)
                If _restartNeeded = value Then Return
                _restartNeeded = value
                NotifyPropertyChanged("RestartNeeded")
            End Set
        End Property

        Public Property IsPreviewEnabled As Boolean
            Get
                Return SystemState.Instance.IsPreviewMode
            End Get
            Set(value As Boolean)
                If SystemState.Instance.IsPreviewMode = value Then Return
                ' Compared against the starting value, not the previous one. Starting off, turning
                ' it on sets this True, and turning it off again clears it.
                RestartNeeded = Not value = BaseValue
                SystemState.Instance.IsPreviewMode = value
                LorviLinRibbon.Ribbon?.Invalidate()

                StatsTracker.TrackSingleAction(LorviLinActions.ActivatePreviewMode, If(value, "on", "off"))
            End Set
        End Property

        Public Sub New()
            BaseValue = SystemState.Instance.IsPreviewMode
            RestartNeeded = False
        End Sub
    End Class
End Namespace
