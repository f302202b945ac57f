' Relays tree selection changes to the OutlineViewModel, which must be the view's DataContext.
Imports System.Windows
Imports System.Windows.Controls
Imports LorviLin.Engine.PowerPoint.CrossReferencing.ViewModels

Namespace PowerPoint.CrossReferencing.Views
    Partial Public Class Outline

        Private Sub TreeView_OnSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
            Dim outlineViewModel = DirectCast(DataContext, ViewModels.Outline.OutlineViewModel)
            ' When the selection is cleared, NewValue is Nothing, and DirectCast passes Nothing on
            ' instead of throwing.
            Dim nodeViewModel = DirectCast(e.NewValue, ViewModels.Outline.NodeViewModel)
            outlineViewModel.RaiseSelectionChanged(nodeViewModel)
        End Sub

    End Class
End Namespace
