' Shows a hierarchy of ItemViewModel nodes in a WPF tree and turns mouse and keyboard input into
' Friend events such as selection, double click, rename, delete, drag over and drop, which
' subscribers act on. Drag state is kept in IsDragging and _dragItem. A left-button move over an
' item starts a drag, later moves raise DragOver and auto-scroll, and releasing the button raises
' AfterDrag. Clearing IsDragging resets the insert markers from RootNode down, and RootNode is set
' by Fill. While the context menu has focus, a nested DispatcherFrame runs; it ends on focus loss,
' on a menu click, or when the menu hides.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.UI.CustomTreeView
Imports LorviLin.Common.Extensions
Imports System.Windows.Controls
Imports LorviLin.Engine.Tools.UI.WPF

Namespace Tools.UI.CustomTreeView
	''' <summary>
	''' Interaction logic for LorviLinTree.xaml
	''' </summary>
	Partial Public Class LorviLinTree
		Implements INotifyPropertyChanged


#Region "Declaration"
		''' <summary>
		''' Nested message loop pushed while the context menu has focus; its Continue flag is
		''' cleared when the menu loses focus.
		''' </summary>
		Private _frame As DispatcherFrame

		''' <summary>
		''' Time of the last context menu click; ExitAllFrames(False) skips its exit within one
		''' second of it, so the hide after a click does not exit frames a second time.
		''' </summary>
		Private _lastClickTime As DateTime
		''' <summary>
		''' Items shown when the right click lands on empty tree space rather than on an item.
		''' </summary>
		Friend DefautContextMenu As List(Of Controls.MenuItem) = New List(Of Controls.MenuItem)
#End Region

		''' <summary>
		''' The "no result" label appears only when the new root has no children while a search
		''' filter is on. Setting both DataContext and _rootItem keeps RootNode equal to the shown
		''' tree.
		''' </summary>
		Friend Sub Fill(item As ItemViewModel)
			If item.Children.Count = 0 AndAlso SearchPane.IsFilterOn Then
				LabelNoresult.Visibility = Visibility.Visible
			Else
				LabelNoresult.Visibility = Visibility.Collapsed
			End If
			TreeView.DataContext = item
			_rootItem = item
		End Sub


		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="searchAllowed">Used to find if filter pane is required</param>
		Public Sub New(searchAllowed As Boolean)
			' Any initialization failure is logged as fatal and rethrown wrapped, with the
			' original as inner exception.
			Try
				' In debug environments the initialization is timed and the milliseconds are
				' logged.
				If Common.Config.EnvironmentDetector.Debug Then
					Dim w As New Stopwatch
					w.Start()
					InitializeComponent()
					SetLocalSettings()
					w.Stop()
					Log.Info(String.Format("Time to InitializeComponent :{0}", w.ElapsedMilliseconds.ToString))
				Else
					InitializeComponent()
					SetLocalSettings()
				End If

			Catch ex As Exception
				Log.Fatal(String.Format("{0} New", NameOf(LorviLinTree)), ex)
				Throw New Exception("Failed to initialize the form.", ex)
			End Try

			' With search allowed, the search pane can pass keyboard focus down to the tree
			' through FocusNextLogicalElement.
			If searchAllowed Then
				AddHandler SearchPane.FocusNextLogicalElement, AddressOf FocusTreeview
			Else 'In case of export window.
				SearchPane.Visibility = Visibility.Collapsed
			End If

			'Create empty context menu.
			TreeView.ContextMenu = New ContextMenu()

			'Bind context menu
			BindContextMenu()
		End Sub

		''' <summary>
		''' Moves focus to the tree and, if nothing is selected, selects the first root item or,
		''' when that one is hidden, its next truly visible node. The key is marked handled so it
		''' goes no further.
		''' </summary>
		Private Sub FocusTreeview(ByVal e As KeyEventArgs)
			TreeView.Focus()
			If TreeView.Items.Count > 0 AndAlso TreeView.SelectedItem Is Nothing Then
				Dim nextVisibleNode As ItemViewModel = DirectCast(TreeView.Items(0), ItemViewModel)
				If Not nextVisibleNode.IsVisible Then nextVisibleNode = nextVisibleNode.NextTrulyVisibleNode
				nextVisibleNode.IsSelected = True
			End If
			e.Handled = True
		End Sub

		''' <summary>
		''' Set language strings for general UI elements.
		''' </summary>
		Private Sub SetLocalSettings()
			LabelNoresult.Content = Messages.Instance.LibraryDetails.NoResult
		End Sub

		''' <summary>
		''' The menu is created in the constructor before this call; the handlers sit on that menu
		''' instance, so a replaced TreeView.ContextMenu would not have them.
		''' </summary>
		Private Sub BindContextMenu()
			TreeView.ContextMenu.AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf OnGotFocusEvent))
			TreeView.ContextMenu.AddHandler(UIElement.LostFocusEvent, New RoutedEventHandler(AddressOf OnLostFocusEvent))
			AddHandler TreeView.ContextMenu.IsVisibleChanged, Sub(x, y) ContextMenu_VisibleChange()
		End Sub

		''' <summary>
		''' Start new dispatch frame to manage calls by context menu
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub OnGotFocusEvent(sender As Object, e As RoutedEventArgs)
			' A new frame is made on each focus gain, and pushing it is queued at Send priority,
			' so the nested loop starts after this handler returns instead of inside it.
			If (sender Is TreeView.ContextMenu) Then
				_frame = New DispatcherFrame()
				Me.Dispatcher.InvokeAsync(AddressOf DispatcherOperation, DispatcherPriority.Send).FireAndForget()
			End If
		End Sub

		''' <summary>
		''' Stop dispatch frame
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub OnLostFocusEvent(sender As Object, e As RoutedEventArgs)
			If (sender Is TreeView.ContextMenu) Then
				' With Continue false, the loop in DispatcherOperation returns and PushFrame ends.
				_frame.Continue = False
			End If
		End Sub

		''' <summary>
		''' Dispatch frame caller
		''' </summary>
		Private Sub DispatcherOperation()
			' Blocks here in a nested message loop until _frame.Continue is false or
			' Dispatcher.ExitAllFrames is called.
			Dispatcher.PushFrame(_frame)

		End Sub


		''' <summary>
		''' Auto close popup by Click on popup or key Esc/Enter
		''' </summary>
		Private Sub ContextMenu_VisibleChange()
			' Runs on both show and hide; only the hide (by click, Esc, Enter or clicking
			' elsewhere) leads to ExitAllFrames.
			If TreeView.ContextMenu.IsVisible = False Then
				ExitAllFrames(False)
			End If
		End Sub

		''' <summary>
		''' A click always exits and records the time; other callers exit only if more than one
		''' second has passed. Example: click at 0.0 s exits, the hide at 0.3 s is skipped, the
		''' mouse leaving the tree at 2.0 s exits.
		''' </summary>
		Private Sub ExitAllFrames(onContextMenuClick As Boolean)
			If onContextMenuClick Then
				_lastClickTime = DateTime.Now
				Dispatcher.ExitAllFrames()
			Else
				If DateTime.Now - _lastClickTime > TimeSpan.FromSeconds(1) Then
					Dispatcher.ExitAllFrames()
				End If
			End If
		End Sub

		''' <summary>
		''' Raised with the clicked menu item and the tree's selected item.
		''' </summary>
		Friend Event ContextMenuClicked(ByRef selectedMenu As Controls.MenuItem, ByRef selectedItem As ItemViewModel)

		''' <summary>
		''' Handler for menu item clicks. The selection is read before frames are exited; it is
		''' Nothing when the default menu was opened on empty space, since that right click clears
		''' the selection. Handled stops the click from bubbling further.
		''' </summary>
		Public Sub ContextMenuClick(sender As Object, e As RoutedEventArgs)
			Dim mouseClicked As Controls.MenuItem = DirectCast(sender, Controls.MenuItem)
			Dim selectedItem As ItemViewModel = DirectCast(TreeView.SelectedItem, ItemViewModel)
			ExitAllFrames(True)
			e.Handled = True
			RaiseEvent ContextMenuClicked(mouseClicked, selectedItem)

		End Sub

#Region "Drag n Drop"
		''' <summary>
		''' When False, mouse moves never start or track a drag.
		''' </summary>
		Public Property CanDrag As Boolean = False

		''' <summary>
		''' Start Drag n Drop by mouse on the selected item
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub TreeView_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs)
			If Not CanDrag Then Return

			'When dragging
			If e.LeftButton = MouseButtonState.Pressed AndAlso IsDragging Then
				Dim item As UIElement = DirectCast(Mouse.DirectlyOver, UIElement)
				Dim scroller As ScrollViewer

				'Scroll
				Dim currentRowDragOver As System.Windows.Point = e.GetPosition(Parent)
				scroller = DirectCast(e.OriginalSource, DependencyObject).FindAncestor(Of ScrollViewer)(True)
				If scroller IsNot Nothing Then

					currentRowDragOver.Y -= 20
					If currentRowDragOver.Y + 40 > TreeView.ActualHeight Then
						scroller.ScrollToVerticalOffset(scroller.VerticalOffset + ((currentRowDragOver.Y + 40 - TreeView.ActualHeight) / 40))
					ElseIf currentRowDragOver.Y < 40 Then
						scroller.ScrollToVerticalOffset(scroller.VerticalOffset + ((currentRowDragOver.Y - 40) / 40))
					End If
				End If

				'Ignore if hover the same item
				If item IsNot Nothing Then
					'Find Treeview Item
					Dim container As Controls.TreeViewItem = item.FindAncestor(Of Controls.TreeViewItem)(True)
					' Over the tree but not over an item: DragOver gets no destination and
					' dropInto True.
					If container Is Nothing Then
						Dim parentTreeView As TreeView = DirectCast(e.OriginalSource, DependencyObject).FindAncestor(Of TreeView)(True)
						If parentTreeView IsNot Nothing Then
							RaiseEvent DragOver(_dragItem, Nothing, True)
						End If
						Return
					End If

					'Get position y
					Dim point As System.Windows.Point = e.GetPosition(container)
					' The header part's height is used, since an expanded container is also as
					' tall as its children.
					Dim containerHeight As Double = DirectCast(container.Template.FindName("PART_Header", container), FrameworkElement).ActualHeight

					'Get data context of the treeviewitem
					Dim destinationNode As ItemViewModel = DirectCast(container.Header, ItemViewModel)

					If destinationNode IsNot Nothing Then
						' dropInto is True in the lower half of the header. Example: header height
						' 24, Y 15 > 12 gives True, Y 8 gives False.
						RaiseEvent DragOver(_dragItem, destinationNode, (point.Y > (containerHeight / 2)))
					End If
				End If
			End If

			'When start dragging
			If IsDragging = False AndAlso e.LeftButton = MouseButtonState.Pressed AndAlso TreeView.SelectedItem IsNot Nothing AndAlso Not DirectCast(TreeView.SelectedItem, ItemViewModel).IsEditing Then
				Dim item As UIElement = DirectCast(Mouse.DirectlyOver, UIElement)
				'Find the Treeitem, find the TreeView source of the treeview item
				Dim container As Controls.TreeViewItem = item.FindAncestor(Of Controls.TreeViewItem)(True)

				' use the following statement in case you need the underlying node
				If container IsNot Nothing Then
					Dim node As ItemViewModel = container.Header
					'not a collection item, so drag it alone
					_dragItem = node
					IsDragging = True
					RaiseEvent BeforeDrag(node)
				End If

			End If

		End Sub

		''' <summary>
		''' Prevent unselect on current selected item when left click
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub TreeViewPreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
			' Make sure something is selected
			Dim selectedItem = DirectCast(TreeView.SelectedItem, ItemViewModel)
			' With nothing selected, default handling applies.
			If selectedItem Is Nothing Then
				Return
			End If

			Dim item As UIElement = DirectCast(Mouse.DirectlyOver, UIElement)
			Dim container As Controls.TreeViewItem
			Dim clickedTreeViewItem As ItemViewModel = Nothing

			If item IsNot Nothing Then
				container = item.FindAncestor(Of Controls.TreeViewItem)(True)
				If container IsNot Nothing AndAlso container.Header IsNot Nothing Then
					clickedTreeViewItem = DirectCast(container.Header, ItemViewModel)
				End If
			End If

			'Verify if a node is beeing renamed AND that the click is out of the item being renamed.(To lose the focus and persists the rename)
			If selectedItem.IsEditing AndAlso clickedTreeViewItem IsNot selectedItem Then
				FocusManager.SetFocusedElement(TreeView, TreeView)
				Return
			End If

			'Verify if a double click on a selected item(without editing mode) and disable default expand/collapse.
			If e.ClickCount = 2 AndAlso clickedTreeViewItem IsNot Nothing AndAlso Not selectedItem.IsEditing Then
				RaiseEvent DoubleClick(clickedTreeViewItem)
				e.Handled = True
				Return
			End If


		End Sub

		''' <summary>
		''' Disable drag n drop when mouse leave tree
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub TreeViewMouseLeave(sender As Object, e As Input.MouseEventArgs)
			' Leaving the tree cancels a drag without AfterDrag; the setter restores the cursor
			' and clears insert markers.
			If IsDragging Then IsDragging = Not IsDragging

			ExitAllFrames(False)
		End Sub

		''' <summary>
		''' End of drag n drop on left click up
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub TreeViewPreviewMouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
			' Any left release gives this control keyboard focus so the key handlers below get
			' input.
			If Me.IsKeyboardFocusWithin = False Then Keyboard.Focus(Me)

			If Not IsDragging Then Return

			Dim originalSource As DependencyObject = DirectCast(e.OriginalSource, DependencyObject)
			' A release on a scrollbar ends the drag without raising AfterDrag.
			Dim scrollBar As Controls.Primitives.ScrollBar = originalSource.FindAncestor(Of Controls.Primitives.ScrollBar)(True)

			If scrollBar Is Nothing Then
				Dim container As Controls.TreeViewItem = originalSource.FindAncestor(Of Controls.TreeViewItem)(True)


				' Released on empty tree space gives AfterDrag with no destination; outside any
				' TreeView no event is raised, but the drag still ends.
				If container Is Nothing Then
					Dim parentTreeView As TreeView = originalSource.FindAncestor(Of TreeView)(True)
					If parentTreeView IsNot Nothing Then
						RaiseEvent AfterDrag(_dragItem, Nothing)
					End If
				Else
					'Raise event after drag
					RaiseEvent AfterDrag(_dragItem, DirectCast(container.Header, ItemViewModel))
				End If

			End If

			IsDragging = False
		End Sub


		Private _isDragging As Boolean = False

		Public Property IsDragging As Boolean
			Get
				Return _isDragging
			End Get
			Set(value As Boolean)
				' Only real changes act and notify. Turning off restores the cursor and clears
				' insert markers before the new value is stored.
				If value <> _isDragging Then
					If value = False Then
						Me.Cursor = Input.Cursors.Arrow
						ResetInsertLines(Me.RootNode)
					End If

					_isDragging = value
					RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsDragging)))
				End If
			End Set
		End Property

		''' <summary>
		''' Depth-first clear of the three insert flags on each descendant; the node passed in keeps
		''' its own flags.
		''' </summary>
		Private Sub ResetInsertLines(node As ItemViewModel)
			For Each child As ItemViewModel In node.Children
				child.InsertAfter = False
				child.InsertBefore = False
				child.InsertInside = False
				ResetInsertLines(child)
			Next
		End Sub

		Friend Event ItemSelected(ByRef source As ItemViewModel)
		Friend Event BeforeDrag(ByRef sender As ItemViewModel)
		Friend Event AfterDrag(ByRef source As ItemViewModel, ByRef destination As ItemViewModel)
		Friend Event DragOver(ByRef sourceItem As ItemViewModel, ByRef destinationItem As ItemViewModel, ByVal dropInto As Boolean)
		Friend Event OnDelete(ByRef sourceItem As ItemViewModel)
		Friend Event BeforeEdit(ByRef sourceItem As ItemViewModel)
		Friend Event AfterEdit(ByRef sourceItem As ItemViewModel)

		''' <summary>
		''' Rename finished: drag state and _dragItem are cleared so a later drop cannot use a stale
		''' item, then AfterEdit is raised.
		''' </summary>
		Friend Sub SignalEditComplete(ByRef sender As ItemViewModel)
			IsDragging = False
			_dragItem = Nothing
			RaiseEvent AfterEdit(sender)
		End Sub

		Friend Event DoubleClick(ByRef sourceItem As ItemViewModel)

		Friend Event ItemMouseEnter(ByRef ItemVM As ItemViewModel)

		Friend Event ItemMouseLeave(ByRef ItemVM As ItemViewModel)

		''' <summary>
		''' Item views call these to relay pointer enter and leave to subscribers.
		''' </summary>
		Friend Sub MouseEntered(ByRef sender As ItemViewModel)
			RaiseEvent ItemMouseEnter(sender)
		End Sub

		Friend Sub MouseLeft(ByRef sender As ItemViewModel)
			RaiseEvent ItemMouseLeave(sender)
		End Sub

#End Region

		''' <summary>
		''' Enable/disable Properties pane
		''' </summary>
		Friend Delegate Sub PropertiesPaneVisibilityChangedEventHandler()

		Friend Event PropertiesPaneVisibilityChanged As PropertiesPaneVisibilityChangedEventHandler

		''' <summary>
		''' Rows 0, 2 and 3 size to content and row 1 takes the rest. The third child of
		''' PropertiesPane toggles; the button shows Less while it is shown and More while
		''' collapsed. On error it is logged and no event is raised.
		''' </summary>
		Private Sub HideButtonClicked(sender As Object, e As RoutedEventArgs)
			TreeView.Focus()

			Layout.RowDefinitions(0).Height = GridLength.Auto
			Layout.RowDefinitions(1).Height = New GridLength(1, GridUnitType.Star)
			Layout.RowDefinitions(2).Height = GridLength.Auto
			Layout.RowDefinitions(3).Height = GridLength.Auto

			Try
				If PropertiesPane.Children(2).Visibility <> Visibility.Visible Then
					PropertiesPane.Children(2).Visibility = Visibility.Visible
					HideButton.Content = Messages.Instance.Common.PropertiesPane.Less
				Else
					PropertiesPane.Children(2).Visibility = Visibility.Collapsed
					HideButton.Content = Messages.Instance.Common.PropertiesPane.More
				End If
				RaiseEvent PropertiesPaneVisibilityChanged()
			Catch ex As Exception
				Log.Error("Properties pane display failed", ex)
			End Try
		End Sub

		''' <summary>
		''' Redirect to search pane
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Public Sub StartSearch(Optional sender As Object = Nothing, Optional e As RoutedEventArgs = Nothing)
			' The image preview is hidden before searching starts.
			ImagePreview.GetInstance.HidePreview()
			SearchPane.StartSearch(sender, e)
		End Sub

		''' <summary>
		''' Prevent to re-select the same selected item( Loop from onSelectedItemChanged )
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub TreeViewOnSelectedItemChanged(sender As Object, e As Windows.RoutedPropertyChangedEventArgs(Of Object))
			Try

				' A repeated notification with the same value is ignored, which stops a selection
				' loop. ItemSelected may get Nothing when the selection is cleared.
				If _lastSelectedItem Is e.NewValue Then Return

				_lastSelectedItem = e.NewValue

				RaiseEvent ItemSelected(DirectCast(TreeView.SelectedItem, ItemViewModel))
			Catch ex As Exception
				' Logged at info level and not rethrown.
				Log.Info("TreeViewOnSelectedItemChanged:", ex)
			End Try
		End Sub

		Private Sub TreeViewMouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
			If sender Is Nothing Then Return
			If Not DirectCast(sender, TreeView).IsFocused Then DirectCast(sender, TreeView).Focus()
			Dim item As UIElement = DirectCast(Mouse.DirectlyOver, UIElement)
			Dim container As Controls.TreeViewItem = Nothing
			If item IsNot Nothing Then
				container = item.FindAncestor(Of Controls.TreeViewItem)(True)
			End If
			' Empty space shows the default menu and clears the selection. Over an item, it is
			' selected and shows its own menu, or none if it cannot expand.
			If container Is Nothing Then
				TreeView.ContextMenu.ItemsSource = DefautContextMenu
				If TreeView.SelectedItem IsNot Nothing Then
					DirectCast(TreeView.SelectedItem, ItemViewModel).IsSelected = False
				End If
			Else
				Dim containerVM As ItemViewModel = container.Header
				containerVM.IsSelected = True
				If Not containerVM.CanExpand Then
					TreeView.ContextMenu.ItemsSource = Nothing
				Else
					TreeView.ContextMenu.ItemsSource = containerVM.ContextMenuList
				End If
			End If
			' Items reflects the ItemsSource just set; Nothing gives zero, so the menu stays
			' closed.
			TreeView.ContextMenu.IsOpen = (TreeView.ContextMenu.Items.Count <> 0)
			e.Handled = True
			ExitAllFrames(False)
		End Sub

		''' <summary>
		''' Set specific key press action: enter, F2
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		Private Sub TreeViewKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
			' Enter acts like a double click; F2 raises BeforeEdit to start a rename.
			Select Case e.Key
				Case Key.Enter
					If TreeView.SelectedItem IsNot Nothing Then
						RaiseEvent DoubleClick(DirectCast(DirectCast(sender, TreeView).SelectedItem, ItemViewModel))
					End If
				Case Key.F2
					If TreeView.SelectedItem IsNot Nothing Then
						RaiseEvent BeforeEdit(DirectCast(DirectCast(sender, TreeView).SelectedItem, ItemViewModel))
					End If
			End Select
		End Sub

		Private Sub TreeViewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
			' Delete raises OnDelete, Escape cancels a drag, and Ctrl+F focuses the search box.
			Select Case e.Key
				Case Key.Delete
					If DirectCast(sender, TreeView).SelectedItem IsNot Nothing Then
						RaiseEvent OnDelete(DirectCast(DirectCast(sender, TreeView).SelectedItem, ItemViewModel))
					End If
				Case Key.Escape
					If IsDragging Then IsDragging = Not IsDragging
				Case Key.F
					' Masking tests only the Control flag, so Ctrl+Shift+F works too.
					If (Keyboard.Modifiers And ModifierKeys.Control) > 0 Then
						SearchPane.inputText.Focus()
					End If
			End Select
		End Sub

		Private Sub TreeViewPreviewKeyDown(sender As Object, e As KeyEventArgs)
			Dim selectedNode As ItemViewModel = DirectCast(DirectCast(sender, TreeView).SelectedItem, ItemViewModel)
			' Preview runs before the tree's own navigation. Down on the last visible node does
			' nothing, and Left on a collapsed level-1 node not being renamed does nothing. Right
			' on a node with no children does nothing. Up on the first visible node, or with no
			' selection, goes to the search box.
			Select Case e.Key
				Case Key.Down
					If selectedNode IsNot Nothing Then
						If selectedNode.IsLastVisibleNode Then
							e.Handled = True
						End If
					End If
				Case Key.Left
					'Fix to prevent close the root folder with Arrow Left.
					If selectedNode IsNot Nothing AndAlso selectedNode.Level = 1 AndAlso Not selectedNode.IsExpanded AndAlso Not selectedNode.IsEditing Then
						e.Handled = True
					End If
				Case Key.Right
					'Fix to prevent unnecessary keyboard interaction when search result is empty.
					If selectedNode IsNot Nothing AndAlso selectedNode.Children.Count = 0 AndAlso Not selectedNode.IsEditing Then
						e.Handled = True
					End If
				Case Key.Up
					If selectedNode Is Nothing OrElse selectedNode.IsFirstVisibleNode Then
						SearchPane.inputText.Focus()
						e.Handled = True
					End If
			End Select
		End Sub

#Region "Declaration"
		''' <summary>
		''' _rootItem is set by Fill or RootNode, and _dragItem when a drag starts;
		''' _lastSelectedItem is the last selection passed on.
		''' </summary>
		Private _rootItem As ItemViewModel
		Private _dragItem As ItemViewModel
		Private _lastSelectedItem As Object
#End Region

		Friend Property RootNode As ItemViewModel
			Get
				Return _rootItem
			End Get
			Set(value As ItemViewModel)
				_rootItem = value
			End Set
		End Property

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	End Class
End Namespace
