' Code-behind for a tag-management window whose tag suggestions appear in a popup list under a
' text box. The view model is kept in a property so the event handlers can read SuggestedTags, set
' ShouldDisplayPopup and run AddSuggestedTagCommand. Arrow keys move focus from the text box into
' the list. Enter or a mouse click in the list adds a suggestion. Other keys send focus back to
' the text box so typing continues.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.LibraryV2.UI.Pane.ViewModels

Namespace LibraryV2.UI.Pane.Views
Public Class ManageTagsWindow

    Private Property ManageTagsWindowViewModel As ManageTagsWindowViewModel

    Friend Sub New(viewModel As ManageTagsWindowViewModel)
        ' DataContext is set before InitializeComponent so the XAML bindings resolve against the
        ' view model as soon as they are created.
        DataContext = viewModel
        ManageTagsWindowViewModel = viewModel
        Me.InitializeComponent()
    End Sub

    Private Sub AddTagsTextBox_OnGotKeyboardFocus(sender As Object, e As KeyboardFocusChangedEventArgs)
        ' The popup reopens on focus only when there is typed text and at least one suggestion.
        If AddTagsTextBox.Text <> "" Then
            If Not ManageTagsWindowViewModel.SuggestedTags.Any Then
                Exit Sub
            End If
            ManageTagsWindowViewModel.ShouldDisplayPopup = True
        End If
    End Sub

    Private Sub AddTagsTextBox_OnPreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' Popup visibility is recalculated on every key press, so it closes as soon as the
        ' suggestion list becomes empty.
        If ManageTagsWindowViewModel.SuggestedTags.Any Then
            ManageTagsWindowViewModel.ShouldDisplayPopup = True
        Else
            ManageTagsWindowViewModel.ShouldDisplayPopup = False
        End If

        If e.Key = Key.Down OrElse e.Key = Key.Up Then
            If TagsListBox.Items.Count > 0 Then
                Dim containerFromItem = TagsListBox.ItemContainerGenerator.ContainerFromItem(TagsListBox.Items.Item(0))
                FocusContainer(containerFromItem)
            End If
        End If
    End Sub

    Private Sub AddTagsTextBoxItem_OnPreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Dim containerFromItem = TagsListBox.ItemContainerGenerator.ContainerFromItem(TagsListBox.Items.Item(0))
        ' A new TagViewModel is built from the clicked TextBlock's text instead of taking the
        ' bound item.
        Dim sse = New TagViewModel(CType(sender, TextBlock).Text)
        FocusContainer(containerFromItem)
        ManageTagsWindowViewModel.AddSuggestedTagCommand.Execute(sse)
    End Sub

    Private Shared Sub FocusContainer(container As DependencyObject)
        CType(container, UIElement).Focus()
    End Sub

    Private Sub TagsListBox_OnPreviewKeyDown(sender As Object, e As KeyEventArgs)

        If e.Key = Key.Enter Then
            Dim selectedListBoxItem As Object = CType(sender, ListBox).SelectedItem
            ManageTagsWindowViewModel.AddSuggestedTagCommand.Execute(CType(selectedListBoxItem, TagViewModel))
            ManageTagsWindowViewModel.ShouldDisplayPopup = False
            Exit Sub
        End If

        ' Up on the first item, or with nothing selected, returns focus to the text box. Any key
        ' other than Up or Down does the same, so typed characters go to the text box.
        If (e.Key = Key.Up AndAlso NoSelectedItemOrFirstItemSelected()) OrElse AnyKeyExceptUpDownArrows(e.Key) Then
            FocusContainer(AddTagsTextBox)
        End If
    End Sub

    Private Function NoSelectedItemOrFirstItemSelected() As Boolean
        ' The first selected item and the first list item are compared through their ToString
        ' text, not by reference.
        Return TagsListBox.SelectedItems.Count = 0 OrElse TagsListBox.SelectedItems(0).ToString() = TagsListBox.Items.Item(0).ToString()
    End Function

    Private Sub ManageTagsWindow_OnClosing(sender As Object, e As CancelEventArgs)
        ' While the popup is open, the first close request only hides the popup and the window
        ' stays open. A later close request goes through.
        If ManageTagsWindowViewModel.ShouldDisplayPopup Then
            e.Cancel = True
            ManageTagsWindowViewModel.ShouldDisplayPopup = False
        End If
    End Sub

    Private Shared Function AnyKeyExceptUpDownArrows(key As Key) As Boolean
        Return key <> Key.Up AndAlso key <> Key.Down
    End Function
End Class
End Namespace
