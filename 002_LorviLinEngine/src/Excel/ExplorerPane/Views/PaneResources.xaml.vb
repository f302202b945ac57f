Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Excel.ExplorerPane.Views
    Partial Public Class PaneResources

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Mouse up down event handler of Explorer Pane's Treeview
        ''' </summary>
        Private Sub ExpandOnSelection(sender As Object, e As MouseButtonEventArgs)
            ' DirectCast throws on a sender of another type, so the check below only catches a
            ' null sender.
            Dim senderAsTviewItem = DirectCast(sender, TreeViewItem)

            If senderAsTviewItem Is Nothing Then
                Return
            End If

            ' MouseUp bubbles up through the ancestor items that share this style. Marking it
            ' handled means only the innermost clicked item toggles, not its parents too.
            If Not e.Handled Then
                senderAsTviewItem.IsExpanded = Not senderAsTviewItem.IsExpanded
                e.Handled = True
            End If
        End Sub

        ''' <summary>
        ''' WORKAROUND for a default Treeview behaviour to expand or collapse the current item when double clicking it:
        ''' there is an open issue in the WPF UI framework when using a Treeview, HierarchicalDataTemplate and the 
        ''' Cut/Copy/Paste functionnalities with CommandManager.InvalidateRequerySuggested() together 
        ''' <see href="https://github.com/Microsoft/WPF-Samples/issues/313">https://github.com/Microsoft/WPF-Samples/issues/313</see>
        ''' </summary>
        Private Sub DeactivateNativeExpandOnDoubleClick(sender As Object, e As MouseButtonEventArgs)
            ' Handling the double click stops the native expand or collapse, so only the MouseUp
            ' toggle applies.
            e.Handled = True
        End Sub
    End Class
End Namespace
