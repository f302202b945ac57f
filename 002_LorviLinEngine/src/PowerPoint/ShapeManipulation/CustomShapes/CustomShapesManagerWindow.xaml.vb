Imports System.Windows
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows

Namespace PowerPoint.ShapeManipulation.CustomShapes
    Public Class CustomShapesManagerWindow

        Public Sub New(customShapesManagerWindowViewModel As CustomShapesManagerWindowViewModel)

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez toute initialisation après l'appel InitializeComponent().
            DataContext = customShapesManagerWindowViewModel
        End Sub

        ''' <summary>
        ''' Walks MenuItem to Menu to Border to Popup. If the XAML template nesting changes, a cast
        ''' here throws InvalidCastException.
        ''' </summary>
        Private Sub InsertMenuItem_OnClick(sender As Object, e As RoutedEventArgs)
            ' For some reasons, CloseOnClick=True don't work when clicking on the AdornerDecorator, so we close it manually
            CType(CType(CType(CType(sender, Controls.MenuItem).Parent, Controls.Menu).Parent, Controls.Border).Parent, Controls.Primitives.Popup).IsOpen = False
        End Sub

    End Class
End Namespace
