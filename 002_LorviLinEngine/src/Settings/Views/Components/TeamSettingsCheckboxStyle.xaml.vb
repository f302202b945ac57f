Namespace Settings.Views.Components
    Partial Public Class TeamSettingsCheckboxStyle
        Inherits System.Windows.ResourceDictionary

        ''' <summary>
        ''' Only loads this resource dictionary's XAML; it adds no code-behind logic.
        ''' </summary>
        Public Sub New()

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez une initialisation supplémentaire sous l'appel InitializeComponent().

        End Sub

    End Class
End Namespace
