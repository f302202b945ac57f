' Code-behind for a tree item template that tracks mouse hover and handles renaming an item in
' place. Both hover handlers climb from the template's Border to its TreeViewItem and pass the
' item's header view model to the enclosing LorviLinTree. A rename runs from the text box getting
' focus when it becomes visible, to Enter or Escape, to StopEdition, which tells the tree the edit
' is done before clearing IsEditing.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Common.Extensions

Namespace Tools.UI.CustomTreeView
Partial Public Class LorviLinUIDictionary

    ''' <summary>
    ''' Finds the TreeViewItem whose template holds this border and reports its header view model to
    ''' the enclosing LorviLinTree. Any exception is swallowed so hover tracking cannot break
    ''' the tree.
    ''' </summary>
    Public Sub TreeViewItem_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        ' The empty Catch swallows every failure, for example a border whose templated parent is
        ' not a TreeViewItem, so hover tracking can never throw into the tree.
        Try
            Dim border = TryCast(sender, Controls.Border)
            If border IsNot Nothing Then
                Dim item = TryCast(border.TemplatedParent, TreeViewItem)

                Dim explorerUserControl = item.FindAncestor(Of LorviLinTree)()
                If explorerUserControl IsNot Nothing Then
                    explorerUserControl.MouseLeft(CType(item.Header, ItemViewModel))
                End If
            End If
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Same path as MouseLeave but reports entry; here a missing LorviLinTree ends up in the empty
    ''' Catch instead of a Nothing check.
    ''' </summary>
    Public Sub TreeViewItem_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        Try
            Dim border = TryCast(sender, Controls.Border)
            If border IsNot Nothing Then
                Dim item = TryCast(border.TemplatedParent, TreeViewItem)

                Dim explorerUserControl = item.FindAncestor(Of LorviLinTree)()
                explorerUserControl.MouseEntered(CType(item.Header, ItemViewModel))
            End If
        Catch
        End Try


    End Sub

    Public Sub EditionBox_KeyUp(sender As Object, e As KeyEventArgs)
        Select Case e.Key
            ' Enter only moves focus, so the text is committed later by StopEdition(False); Escape
            ' cancels at once by calling StopEdition with forceReset True.
            Case Key.Enter
                ValidateEdition(sender)
                e.Handled = True
            Case Key.Escape
                StopEdition(sender, True)
                e.Handled = True
        End Select
    End Sub

    Private Shared Sub ValidateEdition(sender As Object)
        Dim presenter = CType(sender, DependencyObject).FindAncestor(Of ContentPresenter)()
        If presenter IsNot Nothing Then
            Dim treeViewItem As TreeViewItem = CType(presenter.TemplatedParent, TreeViewItem)
            Dim itemViewModel As ItemViewModel = TryCast(treeViewItem.Header, ItemViewModel)
            ' Focusing the TreeViewItem takes keyboard focus away from the text box.
            If itemViewModel IsNot Nothing AndAlso itemViewModel.IsEditing Then
                treeViewItem.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The IsEditing check lets this run only once per edit, so a later call, such as the lost
    ''' focus that follows an Escape, changes nothing.
    ''' </summary>
    Private Shared Sub StopEdition(sender As Object, forceReset As Boolean)
        Dim presenter = CType(sender, DependencyObject).FindAncestor(Of ContentPresenter)()
        If presenter IsNot Nothing Then
            Dim treeViewItem As TreeViewItem = CType(presenter.TemplatedParent, TreeViewItem)
            Dim itemViewModel As ItemViewModel = TryCast(treeViewItem.Header, ItemViewModel)
            If itemViewModel IsNot Nothing AndAlso itemViewModel.IsEditing Then
                ' On cancel the box is reset to the current DisplayedName, otherwise the box's
                ' text becomes the new DisplayedName.
                If forceReset Then
                    CType(sender, Controls.TextBox).Text = itemViewModel.DisplayedName
                Else
                    itemViewModel.DisplayedName = CType(sender, Controls.TextBox).Text
                End If

                Dim cell As LorviLinTree = CType(sender, DependencyObject).FindAncestor(Of LorviLinTree)()
                ' The tree is told before IsEditing is cleared, so it still sees the item as being
                ' edited.
                cell.SignalEditComplete(itemViewModel)
                itemViewModel.IsEditing = False
            End If
        End If
    End Sub

    Public Sub EditionBoxLostFocus(sender As Object, e As RoutedEventArgs)
        StopEdition(sender, False)
    End Sub

    Private Sub TextBox_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim textBox = DirectCast(sender, TextBox)

        ' The box only becomes visible when editing starts; selecting all its text means typing
        ' replaces the whole old name.
        If textBox.IsVisible Then
            textBox.Focus()
            textBox.SelectAll()
            Input.Keyboard.Focus(CType(sender, IInputElement))
        End If
    End Sub
End Class
End Namespace
