' Code-behind for the style delete window. It gives the window PowerPoint as its owner, binds it
' to a new DeleteWindowViewModel, closes it when Escape is pressed, and refreshes the delete
' button whenever the list selection changes.
Imports System.Windows.Input
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.Formatting.ViewModels
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerpointToolbox.ShapeManipulation.Formatting.XAML
    Public Class DeleteShapeStyleWindow
        Private ReadOnly _deleteWindowViewModel As DeleteWindowViewModel

        Public Sub New(ByVal shapeStyleRepository As IShapeStyleRepository)
            InitializeComponent()
            ' Passes PowerPoint's main window handle as the owner, so the window belongs to
            ' PowerPoint.
            Me.SetOwner(New System.IntPtr(Engine.PowerPoint.Application.HWND))

            _deleteWindowViewModel = New DeleteWindowViewModel(shapeStyleRepository)

            Me.DataContext = _deleteWindowViewModel
        End Sub

        ' Si on appuie sur la touche 'ESC', on ferme la fenêtre
        Private Sub ESC_Key(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            If e.Key = Key.Escape Then Me.Close()
        End Sub

        Private Sub ListView_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
            ' Selection is kept on the item view models, so the view model has to be told to
            ' re-check DeleteButtonEnabled here.
            _deleteWindowViewModel.RefreshEnabling()
        End Sub
    End Class
End Namespace
