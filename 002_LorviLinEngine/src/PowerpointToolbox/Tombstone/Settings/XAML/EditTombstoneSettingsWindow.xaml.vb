' Code-behind for the tombstone settings window. Each row handler finds the row's
' DisplayFieldViewModel through the clicked control's templated parent. It then hands the action
' to the one EditTombstoneSettingsWindowViewModel, which makes every state change. Escape closes
' the window with a false dialog result. The mouse wheel scrolls the window's ScrollViewer
' directly.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Engine.PowerpointToolbox.Tombstone.Settings.ViewModels

Namespace PowerpointToolbox.Tombstone.Settings.XAML

    Partial Public Class EditTombstoneSettingsWindow
        ''' <summary>
        ''' Every handler below goes through this shared view model, so the window keeps no field
        ''' state of its own.
        ''' </summary>
        Private ReadOnly _editTombstoneSettingsViewModel As EditTombstoneSettingsWindowViewModel

        'CHANGING FIELDS IN TEMPLATE

        Private Sub Edit_Button_Click(sender As Object, e As RoutedEventArgs)
            ' The button sits inside a row template, so its templated parent's Content is that
            ' row's view model; this member access is late-bound on Object.
            _editTombstoneSettingsViewModel.RenameField(DirectCast(sender.TemplatedParent.Content, DisplayFieldViewModel))
        End Sub

        Private Sub MoveUp_Button_Click(sender As Object, e As RoutedEventArgs)
            ' False moves the field up and True moves it down, the same flag MoveDown passes as
            ' True.
            _editTombstoneSettingsViewModel.ChangeFieldsOrder(DirectCast(sender.TemplatedParent.Content, DisplayFieldViewModel), False)
        End Sub

        Private Sub MoveDown_Button_Click(sender As Object, e As RoutedEventArgs)
            _editTombstoneSettingsViewModel.ChangeFieldsOrder(DirectCast(sender.TemplatedParent.Content, DisplayFieldViewModel), True)
        End Sub

        'CHANGING FIELDS IN ADDING REFERENCE

        Private Sub Add_Button_Click(sender As Object, e As RoutedEventArgs)
            _editTombstoneSettingsViewModel.AddUserInputFormForNewField()
            ' Focus goes to the name box right after the add form is created, so the user can type
            ' the name at once.
            Keyboard.Focus(NameTextBox)
        End Sub

        Private Sub Delete_Button_Click(sender As Object, e As RoutedEventArgs)
            _editTombstoneSettingsViewModel.Delete(DirectCast(sender.TemplatedParent.Content, DisplayFieldViewModel))
        End Sub

        Private Sub IsRequiredChecked(sender As Object, e As RoutedEventArgs)
            IsRequiredChanged(sender)
        End Sub

        Private Sub IsRequiredUnchecked(sender As Object, e As RoutedEventArgs)
            IsRequiredChanged(sender)
        End Sub

        Private Sub IsRequiredChanged(sender As Object)
            Dim field As DisplayFieldViewModel = DirectCast(sender.TemplatedParent.Content, DisplayFieldViewModel)
            ' DirectCast of Nothing gives Nothing, so a row with no content is ignored instead of
            ' reaching the view model.
            If field Is Nothing Then Return
            _editTombstoneSettingsViewModel.ChangeIsRequired(field, field.IsRequired)
        End Sub

        Private Sub Persist_Add_Button_Click(sender As Object, e As RoutedEventArgs)
            _editTombstoneSettingsViewModel.PersistAddedField()
        End Sub

        'MISC BEHAVIOURS

        Private Sub ESC_Key(sender As Object, e As KeyEventArgs)
            ' Only Escape reacts; every other key passes through untouched.
            If e.Key.ToString() = System.Windows.Input.Key.Escape.ToString() Then
                DialogResult = False
                Close()
            End If
        End Sub

        Private Sub ListViewScrollViewer_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
            Dim Control = DirectCast(sender, EditTombstoneSettingsWindow)
            ' A wheel turned up gives a positive Delta, which lowers the offset and scrolls up,
            ' for example 120 moves 120 units toward the top.
            Control.ScrollViewer.ScrollToVerticalOffset(Control.ScrollViewer.VerticalOffset - e.Delta)
            ' Marking the event handled stops inner controls from applying their own scroll as
            ' well.
            e.Handled = True
        End Sub

        Private Sub DatabaseSelectionChanged(sender As Object, e As SelectionChangedEventArgs)
            _editTombstoneSettingsViewModel.RefreshFields()
            ' Any half-filled add form is dropped when the database changes, after the fields are
            ' reloaded.
            _editTombstoneSettingsViewModel.AddField = Nothing
        End Sub
    End Class

End Namespace
