' Computes a WPF TreeViewItem's depth by counting the TreeViewItem ancestors found through the
' visual tree. It skips intermediate elements such as panels and presenters.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Runtime.CompilerServices
Namespace Tools.Extensions
Public Module TreeViewItemExtensions

    <Extension()>
    Public Function GetDepth(item As TreeViewItem) As Integer
        Dim depth As Integer = 0
        Dim parent As TreeViewItem = GetParent(item)

        While parent IsNot Nothing
            parent = GetParent(parent)
            depth += 1
        End While

        Return depth
    End Function

    Private Function GetParent(item As TreeViewItem) As TreeViewItem
        Dim parent As DependencyObject = VisualTreeHelper.GetParent(item)

        ' The walk also stops at the owning TreeView, which yields Nothing here, so a top-level
        ' item has depth 0 and its child has depth 1.
        While TypeOf parent IsNot TreeViewItem AndAlso TypeOf parent IsNot TreeView
            parent = VisualTreeHelper.GetParent(parent)
        End While

        Return TryCast(parent, TreeViewItem)
    End Function
End Module
End Namespace
