' Exposes the two arrange-pane options for binding, reading each one from the shared user settings
' on every get and writing both back as one new settings object on every change. A changed
' alignment flag runs the apply-solution callback. A changed margin mode runs the container
' fill-mode callback. Both callbacks are supplied to the constructor.
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
Imports LorviLin.Common.Wpf

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Class AdvancedSettingsViewModel
        Inherits NotifyPropertyChangedBase

        Private ReadOnly _applySelectedSolution As Action
        Private ReadOnly _updateContainerFillMode As Action

        Private _alignShapeTopLeft As Boolean
        Public Property AlignShapeTopLeft As Boolean
            Get
                ' The getter refreshes the backing field from settings, so the setter's equality
                ' check compares against the stored value.
                _alignShapeTopLeft = UserSettings.Instance.ArrangePaneSettings.AlignShapeTopLeft
                Return _alignShapeTopLeft
            End Get
            Set (value As Boolean)
                If _alignShapeTopLeft = value Then Return

                _alignShapeTopLeft = value
                ' Settings are replaced as a whole, so the other option is carried over from its
                ' backing field.
                UserSettings.Instance.ArrangePaneSettings = new ArrangePaneSettings(value, _marginMode)
                Me._applySelectedSolution.Invoke()
            End Set
        End Property

        Private _marginMode As ArrangeMarginModes
        Public Property MarginMode As ArrangeMarginModes
            Get
                _marginMode = UserSettings.Instance.ArrangePaneSettings.MarginMode
                Return _marginMode
            End Get
            Set (value As ArrangeMarginModes)
                If _marginMode = value Then Return

                _marginMode = value
                UserSettings.Instance.ArrangePaneSettings = New ArrangePaneSettings(_alignShapeTopLeft, value)
                Me._updateContainerFillMode.Invoke()
            End Set
        End Property

        Public Sub New(applySelectedSolution As Action, updateContainerFillMode As Action)
            Me._applySelectedSolution = applySelectedSolution
            Me._updateContainerFillMode = updateContainerFillMode
        End Sub
    End Class
End Namespace
