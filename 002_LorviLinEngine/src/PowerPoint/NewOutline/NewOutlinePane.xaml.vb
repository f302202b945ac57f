' Code-behind for the outline pane. It requires a view model, makes that model the DataContext,
' and forwards tree selection changes to the model's Outline.
Imports System.Windows
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels.Outline

Namespace PowerPoint.NewOutline
    Partial Public Class NewOutlinePane
        Sub New(newOutlinePaneViewModel As NewOutlinePaneViewModel)
            If newOutlinePaneViewModel Is Nothing Then Throw New ArgumentNullException(NameOf(newOutlinePaneViewModel))
            InitializeComponent()

            DataContext = newOutlinePaneViewModel
        End Sub

        Private Sub TreeView_OnSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
            Dim newOutlinePaneViewModel As NewOutlinePaneViewModel = CType(DataContext, NewOutlinePaneViewModel)
            ' NewValue is cast directly, so every tree item must be a NodeViewModel or Nothing, or
            ' this cast throws.
            Dim selectedNode As NodeViewModel = CType(e.NewValue, NodeViewModel)
            newOutlinePaneViewModel.Outline.RaiseSelectionChanged(selectedNode)
        End Sub
    End Class
End Namespace
