' Code-behind for the tree item template, handling mouse-down focus and how items scroll into
' view.
Imports System.Windows
Imports System.Windows.Markup
Imports System.Runtime.CompilerServices
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorviLin.Common.Extensions


Namespace ExcelToolbox.Modeling.SmartTrack
	Public Partial Class TreeViewItemTemplate
		''' <summary>
		''' -1 means the indent has not been measured yet. It is measured once from the first item
		''' and reused for every later item.
		''' </summary>
		Dim _offset As Integer = -1
		Private Const ItemsHostName As String = "ItemsHost"

		Public Sub New()
			InitializeComponent()
		End Sub

		Public Sub PreviewMouseDownHandler(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
			If sender IsNot Nothing AndAlso TypeOf sender Is TreeViewItem Then
				Dim item = DirectCast(sender, TreeViewItem)
				If (item.DataContext IsNot Nothing) AndAlso TypeOf item.DataContext Is NodeViewModel Then
					Dim node = DirectCast(item.DataContext, NodeViewModel)
					' Only a click on an already selected node refocuses it; a first click just
					' selects the node.
					If node.IsSelected Then Engine.Excel.TryToForSmartTrackActions(Sub() node.Focus(), False, "TreeViewItemOnMouseDown")
				End If
			End If
		End Sub

		Public Sub RequestBringIntoViewHandler(ByVal sender As Object, ByVal e As RequestBringIntoViewEventArgs)
			If e.TargetObject IsNot Nothing Then
				If TypeOf e.TargetObject Is ContentPresenter Then
					Dim size = DirectCast(e.TargetObject, ContentPresenter).RenderSize
					Dim parentTreeView As TreeView = DependencyObjectExtensions.FindAncestor(Of TreeView)(sender, True)
					Dim offset = GetOffset(sender)
					' The rectangle starts left of the item by its indent and spans the whole tree
					' width. Because of that, bringing it into view scrolls vertically and keeps
					' the horizontal position at the tree's left edge.
					Dim topLeft As New Point(-offset, size.Height)
					Dim bottomRight As New Point(parentTreeView.ActualWidth - offset, 0)
					Dim bounds As New Rect(topLeft, bottomRight)
					sender.BringIntoView(bounds)
					e.Handled = True
				End If
			End If
		End Sub

		Private Function GetOffset(ByVal treeViewItemObject As Object) As Integer
			If _offset = -1 Then
				Dim item = DirectCast(treeViewItemObject, TreeViewItem)
				Dim presenter = DirectCast(item.Template.FindName(ItemsHostName, item), ItemsPresenter)
				' The indent is twice the left margin of the items host. For a margin of 19 it is
				' 38.
				_offset = CInt(presenter.Margin.Left * 2)
			End If
			Return _offset
		End Function
	End Class
End Namespace
