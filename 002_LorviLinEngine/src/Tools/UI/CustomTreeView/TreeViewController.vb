' Keeps a tree control in step with a hierarchy of items by building one view model per item,
' caching it, and handing the rebuilt tree to the control on each reload. The constructor hooks
' every tree event to an overridable handler that subclasses fill in, and Dispose unhooks the same
' set. ReloadTree walks the items from RootNode through BuildViewModelTree, reusing cached view
' models, then can prune the cache with CleanItemList. SelectItem and FindDuplicate look items up
' in the same caches.
Option Explicit On
Option Infer Off
Option Strict On

Imports LorviLin.Engine.Tools.UI.CustomTreeView.ItemViewModel

Namespace Tools.UI.CustomTreeView
	Partial Public MustInherit Class TreeViewController
		''' <summary>
		''' Root of the item hierarchy that ReloadTree walks on every reload.
		''' </summary>
		Friend RootNode As Item

		''' <summary>
		''' Cache from each item to its view model, kept across reloads so a known item gets its
		''' existing view model and state back instead of a new one.
		''' </summary>
		Private _itemList As Dictionary(Of Item, ItemViewModel) = New Dictionary(Of Item, ItemViewModel)
		''' <summary>
		''' Lookup that SelectItem uses in place of the main cache while the search pane's filter is
		''' on.
		''' </summary>
		Private _itemListFilterMode As Dictionary(Of Item, ItemViewModel) = New Dictionary(Of Item, ItemViewModel)
		Friend WithEvents Tree As LorviLinTree

		Protected MustOverride Sub UI_TreeMouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)

		' Handlers of the tree's events; a subclass overrides those it reacts to.
		Protected Overridable Sub UI_OnDelete(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_BeforeEdit(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_AfterEdit(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_BeforeDrag(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_AfterDrag(ByRef sourceIt As ItemViewModel, ByRef destIt As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_DragOver(ByRef item As ItemViewModel, ByRef itemOver As ItemViewModel, after As Boolean)
		End Sub

		Protected Overridable Sub UI_DoubleClick(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_MouseEnter(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_MouseLeave(ByRef sender As ItemViewModel)
		End Sub

		Protected Overridable Sub UI_ContextMenuClick(ByRef action As System.Windows.Controls.MenuItem, ByRef sender As ItemViewModel)
		End Sub

		' Styles and context menu of a view model created for an item.
		Protected Overridable Sub InitializeViewModelProperties(ByRef sender As ItemViewModel)
		End Sub

		Public Overridable Sub ViewModelPropertiesInitFilter(ByRef sender As ItemViewModel)
		End Sub

		' Display of an item whose name is empty.
		Protected Overridable Sub HandleEmptyVMNames(ByRef sender As ItemViewModel)
		End Sub

		''' <summary>
		''' Each tree event goes to the matching overridable handler; Dispose must remove exactly
		''' this set, or the tree keeps calling into this controller.
		''' </summary>
		Public Sub New(ByRef rootItem As Item, Tree As LorviLinTree)
			Me.Tree = Tree
			Me.RootNode = rootItem

			AddHandler Tree.OnDelete, AddressOf UI_OnDelete
			AddHandler Tree.BeforeEdit, AddressOf UI_BeforeEdit
			AddHandler Tree.AfterEdit, AddressOf UI_AfterEdit
			AddHandler Tree.BeforeDrag, AddressOf UI_BeforeDrag
			AddHandler Tree.AfterDrag, AddressOf UI_AfterDrag
			AddHandler Tree.DragOver, AddressOf UI_DragOver
			AddHandler Tree.DoubleClick, AddressOf UI_DoubleClick
			AddHandler Tree.ItemMouseEnter, AddressOf UI_MouseEnter
			AddHandler Tree.ItemMouseLeave, AddressOf UI_MouseLeave
			AddHandler Tree.ContextMenuClicked, AddressOf UI_ContextMenuClick
			AddHandler Tree.MouseEnter, AddressOf UI_TreeMouseEnter
			AddHandler Tree.SearchPane.SearchStart, AddressOf Filter
		End Sub

		''' <summary>
		''' Empties both caches and drops the root, then unhooks the same handlers the constructor
		''' added; the Tree reference itself is kept.
		''' </summary>
		Public Sub Dispose()
			_itemList.Clear()
			_itemListFilterMode.Clear()
			Me.RootNode = Nothing
			RemoveHandler Tree.OnDelete, AddressOf UI_OnDelete
			RemoveHandler Tree.BeforeEdit, AddressOf UI_BeforeEdit
			RemoveHandler Tree.AfterEdit, AddressOf UI_AfterEdit
			RemoveHandler Tree.BeforeDrag, AddressOf UI_BeforeDrag
			RemoveHandler Tree.AfterDrag, AddressOf UI_AfterDrag
			RemoveHandler Tree.DragOver, AddressOf UI_DragOver
			RemoveHandler Tree.DoubleClick, AddressOf UI_DoubleClick
			RemoveHandler Tree.ItemMouseEnter, AddressOf UI_MouseEnter
			RemoveHandler Tree.ItemMouseLeave, AddressOf UI_MouseLeave
			RemoveHandler Tree.ContextMenuClicked, AddressOf UI_ContextMenuClick
			RemoveHandler Tree.MouseEnter, AddressOf UI_TreeMouseEnter
			RemoveHandler Tree.SearchPane.SearchStart, AddressOf Filter
		End Sub

		Friend ReadOnly Property ItemList As Dictionary(Of Item, ItemViewModel)
			Get
				Return _itemList
			End Get
		End Property

		''' <summary>
		''' With clearItems True every item gets a fresh view model, so
		''' InitializeViewModelProperties runs again for all of them; the cache is pruned only after
		''' the tree is filled.
		''' </summary>
		Public Overridable Sub ReloadTree(Optional itemsStillInUse As List(Of Item) = Nothing, Optional clearItems As Boolean = Nothing)
			If clearItems Then
				_itemList.Clear()
			End If
			Tree.Fill(BuildViewModelTree(Me.RootNode, Nothing))
			If itemsStillInUse IsNot Nothing Then
				CleanItemList(itemsStillInUse)
			End If
		End Sub

		''' <summary>
		''' Recursive, depth-first: returns the view model for currentItem with its whole subtree
		''' rebuilt beneath it.
		''' </summary>
		Private Function BuildViewModelTree(currentItem As Item, parentItemViewModel As ItemViewModel) As ItemViewModel
			Dim itemViewModel As ItemViewModel
			' A cached view model keeps its identity but gets parent, name and level reset; Level
			' is the parent's plus one, so a grandchild of the root gets 2.
			If _itemList.ContainsKey(currentItem) Then
				itemViewModel = Me._itemList(currentItem)
				Try
					itemViewModel.Children.Clear()
				Catch
				End Try
				itemViewModel.Parent = parentItemViewModel
				itemViewModel.DisplayedName = currentItem.Name
				If parentItemViewModel IsNot Nothing Then
					itemViewModel.Level = parentItemViewModel.Level + 1
				Else
					itemViewModel.Level = 0
				End If
			Else
				' Only new view models go through InitializeViewModelProperties, so styles and
				' menus are set once per cache entry.
				itemViewModel = New ItemViewModel(parentItemViewModel, currentItem)
				_itemList.Add(currentItem, itemViewModel)
				InitializeViewModelProperties(itemViewModel)
			End If

			' Each child is built with this view model as parent before being attached here.
			Dim children As List(Of ItemViewModel) = currentItem.Children.Select(Function(subIt As Item) BuildViewModelTree(subIt, itemViewModel)).ToList()
			For Each child As ItemViewModel In children
				Try
					itemViewModel.Children.Add(child)
				Catch
				End Try
			Next
			' Called after the children are attached, so the handler sees the complete subtree.
			HandleEmptyVMNames(itemViewModel)
			Return itemViewModel
		End Function

		''' <summary>
		''' Removes cache entries whose items are not listed: keys A, B, C with existingItems A, C
		''' leaves only A and C.
		''' </summary>
		Friend Sub CleanItemList(existingItems As List(Of Item))
			Dim toRemove As List(Of Item) = New List(Of Item)
			toRemove.AddRange(_itemList.Keys)
			For Each it As Item In existingItems
				toRemove.Remove(it)
			Next

			For Each i As Item In toRemove
				_itemList.Remove(i)
			Next
		End Sub

		Private Sub Filter(ByRef input As String)
		End Sub

		Friend Function FindDuplicate(item As ItemViewModel) As ItemViewModel
			' SingleOrDefault throws if two or more other view models share the name; with none,
			' the default pair's Value is Nothing.
			Return _itemList.AsQueryable().SingleOrDefault(Function(p As KeyValuePair(Of Item, ItemViewModel)) p.Value IsNot item AndAlso p.Value.DisplayedName = item.DisplayedName).Value
		End Function

		Protected Sub SelectItem(it As Item)
			' Looks in the filter-mode lookup or the main cache depending on the search pane; an
			' item missing from that lookup is ignored.
			If Tree.SearchPane.IsFilterOn Then
				If _itemListFilterMode.ContainsKey(it) Then
					_itemListFilterMode(it).IsSelected = True
				End If
			Else
				If _itemList.ContainsKey(it) Then
					_itemList(it).IsSelected = True
				End If
			End If
		End Sub

	End Class
End Namespace
