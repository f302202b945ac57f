' Code-behind for the context-menu sample: it supplies a fixed three-item list for binding and
' closes a context menu from its close button.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Common

Namespace Tools.DesignSystem.Expanders
Partial Public Class ContextMenusExpander

    Public Property TextBoxWithDropDownItems As List(Of String) = New List(Of String) From {"Item 1", "Item 2", "Item 3"}

    Private Sub ContextMenu_OnCloseButtonClicked(sender As Object, e As MouseButtonEventArgs)
        ' Closes only the context menu attached to ContextMenuWithCloseIconButton, whichever
        ' element raised the click.
        ContextMenuWithCloseIconButton.ContextMenu.IsOpen = False
    End Sub
End Class
End Namespace
