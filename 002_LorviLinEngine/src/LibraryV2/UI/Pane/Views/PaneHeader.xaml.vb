' Code-behind for the pane header's filter and notifications toggle buttons. Each button opens its
' context menu below itself and stays checked with hit testing off while the menu is open. The
' matching close handler restores hit testing, so clicking the button again does not fire a second
' toggle mid-menu. Only the filter button for the current host application (PowerPoint, Excel or
' Word) is used. Every handler passes exceptions to Engine.Instance.HandleException with a label
' naming the action.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Threading
Imports LorviLin.Engine.Tools.LorviLinTheme.Controls
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.UI.Pane.Views
Public Class PaneHeader
    Private Sub OpenFilterContextMenu(sender As Object, e As RoutedEventArgs)
        Try
            ' The checks are independent, so each host flag that is true opens its own button's
            ' menu.
            If Engine.IsPowerPoint Then
                OpenFilterContextMenu(PowerPointFilterToggleButton)
            End If
            If Engine.IsExcel Then
                OpenFilterContextMenu(ExcelFilterToggleButton)
            End If
            If Engine.IsWord Then
                OpenFilterContextMenu(WordFilterToggleButton)
            End If
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Open filter context menu", True, CancellationToken.None)
        End Try
    End Sub

    ''' <summary>
    ''' The menu is anchored to the button and placed directly below it with no horizontal shift.
    ''' </summary>
    Private Shared Sub OpenFilterContextMenu(toggleButton As ToggleButton)
        toggleButton.ContextMenu.PlacementTarget = toggleButton
        toggleButton.ContextMenu.Placement = PlacementMode.Bottom
        toggleButton.ContextMenu.HorizontalOffset = 0
        toggleButton.ContextMenu.IsOpen = True
        toggleButton.IsChecked = True
        ' Hit testing stays off until UpdateFilterState turns it back on.
        toggleButton.IsHitTestVisible = False
    End Sub

    Private Sub UpdateFilterState(sender As Object, e As RoutedEventArgs)
        Try
            Dim paneViewModel = TryCast(DataContext, PaneViewModel)
            Dim resultsViewModel = paneViewModel.ResultsViewModel
            Dim filtersMenuViewModel = resultsViewModel.FiltersMenuViewModel
            ' After the menu closes, the button stays checked only while some filter is unchecked.
            ' This keeps it highlighted while filtering is in effect.
            filtersMenuViewModel.IsFilterButtonChecked = filtersMenuViewModel.AreSomeFiltersUnchecked()

            If Engine.IsPowerPoint Then
                PowerPointFilterToggleButton.IsHitTestVisible = True
            End If
            If Engine.IsExcel Then
                ExcelFilterToggleButton.IsHitTestVisible = True
            End If
            If Engine.IsWord Then
                WordFilterToggleButton.IsHitTestVisible = True
            End If
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Update filter state", True, CancellationToken.None)
        End Try
    End Sub

    Private Sub OpenNotificationsContextMenu(sender As Object, e As RoutedEventArgs)
        Try
            Dim paneViewModel = CType(DataContext, PaneViewModel)
            ' No notifications menu is shown while synchronizing or uploading.
            If paneViewModel.IsSynchronizingOrUploading Then
                Exit Sub
            End If
            Dim notificationsToggleButtonControl As ToggleButton = NotificationsToggleButton
            notificationsToggleButtonControl.ContextMenu.PlacementTarget = notificationsToggleButtonControl
            notificationsToggleButtonControl.ContextMenu.Placement = PlacementMode.Bottom
            notificationsToggleButtonControl.ContextMenu.HorizontalOffset = 0
            notificationsToggleButtonControl.ContextMenu.IsOpen = True
            notificationsToggleButtonControl.IsChecked = True
            notificationsToggleButtonControl.IsHitTestVisible = False
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Open notifications", True, CancellationToken.None)
        End Try
    End Sub

    Private Sub OnNotificationsContextMenuClosed(sender As Object, e As RoutedEventArgs)
        Try
            ' Reverses the state set when the menu opened: hit testing is restored and the button
            ' is unchecked.
            NotificationsToggleButton.IsHitTestVisible = True
            NotificationsToggleButton.IsChecked = False
        Catch ex As Exception
            Engine.Instance.HandleException(ex, "Close notifications", True, CancellationToken.None)
        End Try
    End Sub
End Class
End Namespace
