' Code-behind for an ItemsControl whose content comes from XAML; the shared CheckBoxVisibility
' property shows its check boxes only for integrators or in debug environments.
Imports LorviLin.Engine.Tools
Imports LorviLin.Common.Config
Imports System.Windows.Controls
Imports System.Windows

Namespace Settings.Views.Components
    Partial Public Class ContentSourceSettings
        Inherits ItemsControl

        Public Sub New()

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez une initialisation supplémentaire sous l'appel InitializeComponent().

        End Sub

        Public Shared ReadOnly Property CheckBoxVisibility As Visibility
            Get
                Dim isIntegrator As Boolean = Licensing.FeatureManager.GetInstance().IsIntegrator()
                Dim isDebug As Boolean = EnvironmentDetector.Debug

                ' Collapsed rather than Hidden, so hidden check boxes take up no layout space; the
                ' value is recomputed on every read.
                Return If(isIntegrator OrElse isDebug, Visibility.Visible, Visibility.Collapsed)
            End Get
        End Property

    End Class
End Namespace
