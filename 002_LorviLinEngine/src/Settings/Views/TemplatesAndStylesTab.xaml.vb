Imports System.Windows.Controls

Namespace Settings.Views
    Partial Public Class TemplatesAndStylesTab
        Inherits UserControl

        ''' <summary>
        ''' Only loads the XAML; this view adds no code-behind behaviour.
        ''' </summary>
        Public Sub New()

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez une initialisation supplémentaire sous l'appel InitializeComponent().

        End Sub
    End Class
End Namespace
