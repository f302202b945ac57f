' Applies the SolutionViewModel bound to a clicked item in the positions list.
Imports System.Windows.Controls
Imports System.Windows.Input
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Class PositionsListViewItemTemplate

        Private Sub SolutionClicked(sender As Object, e As MouseButtonEventArgs)
            ' Clicks whose sender isn't a ListBoxItem, or whose DataContext isn't a
            ' SolutionViewModel, are ignored.
            If sender Is Nothing OrElse Not TypeOf sender Is ListBoxItem Then Return
            Dim senderAsListBoxItem = CType(sender, ListBoxItem)
            If senderAsListBoxItem.DataContext Is Nothing OrElse Not TypeOf senderAsListBoxItem.DataContext Is SolutionViewModel Then Return
            Dim senderDataContextVm = CType(senderAsListBoxItem.DataContext, SolutionViewModel)
            senderDataContextVm.ApplySolution()
        End Sub
    End Class
End Namespace
