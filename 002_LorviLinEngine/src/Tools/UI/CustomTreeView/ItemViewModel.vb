' View model for one node of a custom tree view. It wraps an Item, keeps a parent link, a child
' collection and a depth Level, and exposes bindable state such as name, tooltip, picture, icon,
' expansion, selection, editing and insert markers. Most setters raise PropertyChanged only when
' the value actually changes. Expansion spreads along the tree: collapsing a node collapses its
' descendants, expanding one expands its ancestors, and selecting a node can expand its parent.
' Expansion and selection changes are also broadcast through shared events, and navigation
' properties walk siblings and ancestors to find neighbouring or visible nodes.
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Extensions

Namespace Tools.UI.CustomTreeView
Public Class ItemViewModel
    Implements INotifyPropertyChanged, IDisposable
    'Nested menus would be created with a list
    Private _ContextMenuList As List(Of MenuItem) = New List(Of MenuItem)
    ReadOnly _children As ObservableCollection(Of ItemViewModel)

    Private _parent As ItemViewModel
    ReadOnly _Item As Item

    ''' <summary>
    ''' Level comes from the parent: a root gets 0, its child 1, a grandchild 2. The new node is not
    ''' added to parent.Children here, and DisplayedName starts as Item.Name.
    ''' </summary>
    Friend Sub New(ByRef parent As ItemViewModel, ByRef Item As Item)
        _parent = parent
        _Item = Item
        _children = New ObservableCollection(Of ItemViewModel)
        _picture = Nothing
        _displayedName = Item.Name
        If parent IsNot Nothing Then
            Level = parent.Level + 1
        Else
            Level = 0
        End If
    End Sub

    Public Property ContextMenuList As List(Of MenuItem)
        Get
            Return _ContextMenuList
        End Get
        Set(value As List(Of MenuItem))
            _ContextMenuList = value
        End Set
    End Property
    Public ReadOnly Property Children() As ObservableCollection(Of ItemViewModel)
        Get
            Return _children
        End Get
    End Property

    Public Property Parent() As ItemViewModel
        Get
            Return _parent
        End Get
        Set(value As ItemViewModel)
            _parent = value
        End Set
    End Property

    Public ReadOnly Property Item() As Item
        Get
            Return _Item
        End Get
    End Property

    ''' <summary>
    ''' Walks upward through Parent links. It returns True when candidateParent appears above item,
    ''' and False for the node itself or when the root is reached without a match.
    ''' </summary>
    Public Shared Function IsDescendant(ByRef item As ItemViewModel, ByRef candidateParent As ItemViewModel) As Boolean
        If item Is candidateParent Then Return False
        Dim current As ItemViewModel = item
        While current.Parent IsNot Nothing
            If current.Parent Is candidateParent Then Return True
            current = current.Parent
        End While

        Return False
    End Function

    Public Property HeaderStyle() As String

    Public Property TextBlockStyle As String
        Get
            Return _textBlockStyle
        End Get
        Set(value As String)
            If _textBlockStyle = value Then Return
            _textBlockStyle = value
            OnPropertyChanged("TextBlockStyle")
        End Set
    End Property

    Public Property MouseEffect As Boolean = True


    Public ReadOnly Property PictureEnabled() As Boolean
        Get
            Return _picture IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Picture() As BitmapImage
        Get
            ' The image loads lazily on first read from the stored path and is then cached in
            ' _picture until a new path or image replaces it.
            If _picture Is Nothing AndAlso Not String.IsNullOrEmpty(_picturePath) Then
                _picture = ImagesHelper.LoadImageWithoutFileLock(_picturePath)
            End If
            Return _picture
        End Get
    End Property

    ''' <summary>
    ''' A new path clears any cached image so the next Picture read reloads it. PictureEnabled
    ''' depends on _picture, not the path, so it stays False until something reads Picture.
    ''' </summary>
    Public Sub SetPicture(path As String)
        If _picture Is Nothing Then
            _picturePath = path
            OnPropertyChanged("Picture")
            OnPropertyChanged("PictureEnabled")
        Else
            _picturePath = path
            _picture = Nothing
            OnPropertyChanged("Picture")
        End If
    End Sub

    ''' <summary>
    ''' Reassigning the same instance is ignored. PictureEnabled is announced only when going from
    ''' no image to one; later replacements raise Picture alone.
    ''' </summary>
    Public Sub SetPicture(ByRef im As BitmapImage)
        If _picture Is Nothing Then
            _picture = im
            OnPropertyChanged("Picture")
            OnPropertyChanged("PictureEnabled")
        Else
            If _picture Is im Then Return
            _picture = im
            OnPropertyChanged("Picture")
        End If
    End Sub

    Public ReadOnly Property Icon() As BitmapImage
        Get
            Return _Icon
        End Get
    End Property
    Public ReadOnly Property IconEnabled() As Boolean
        Get
            Return _Icon IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Follows the same rules as SetPicture(BitmapImage): IconEnabled is raised only on the first
    ''' assignment, and the same instance is ignored.
    ''' </summary>
    Public Sub SetIcon(ByRef im As BitmapImage)
        If _Icon Is Nothing Then
            _Icon = im
            OnPropertyChanged("Icon")
            OnPropertyChanged("IconEnabled")
        Else
            If _Icon Is im Then Return
            _Icon = im
            OnPropertyChanged("Icon")
        End If
    End Sub

    Public Property CanSuppress As Boolean
        Get
            Return _canSuppress
        End Get
        Set(value As Boolean)
            If _canSuppress = value Then Return
            _canSuppress = value
            OnPropertyChanged("CanSuppress")
        End Set
    End Property

    Public Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            If _IsVisible = value Then Return
            _IsVisible = value
            OnPropertyChanged("IsVisible")
        End Set
    End Property

    Public Property DisplayedName As String
        Get
            Return _displayedName
        End Get
        Set(value As String)
            If _displayedName = value Then Return
            _displayedName = value
            OnPropertyChanged("DisplayedName")
        End Set
    End Property
    Public Property ToolTip As String
        Get
            Return _toolTip
        End Get
        Set(value As String)
            If _toolTip = value Then Return
            _toolTip = value
            OnPropertyChanged("ToolTip")
        End Set
    End Property

    Public Property IsExpanded As Boolean
        Get
            ' Reports expanded only while CanExpand is also true, so a node whose flag is set but
            ' cannot expand reads as collapsed.
            Return _isExpanded AndAlso _canExpand
        End Get
        Set(value As Boolean)
            If value <> _isExpanded Then
                ' Collapsing first collapses each child, recursively, so reopening a node shows
                ' its subtree closed.
                If Not value Then
                    For Each child In Children
                        child.IsExpanded = False
                    Next
                End If
                _isExpanded = value
                RaiseEvent ExpandEvent(Me, value)
                OnPropertyChanged("IsExpanded")
            End If
            ' Runs even when the value did not change, so setting True on an expanded node still
            ' pushes expansion up through each ancestor until the root, whose parent is Nothing.
            If _isExpanded AndAlso _parent IsNot Nothing Then
                _parent.IsExpanded = True
            End If
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get

        Set(value As Boolean)
            If value = _isSelected Then Return
            _isSelected = value
            OnPropertyChanged("IsSelected")

            ' Selected and Unselected are shared events, raised after the IsSelected notification.
            If value Then
                RaiseEvent Selected(Me)
            Else
                RaiseEvent Unselected(Me)
            End If

            ' Expands a collapsed parent when a node becomes selected. Through the IsExpanded
            ' setter this then opens every ancestor above it.
            If value AndAlso NullableExtension.Is(_parent?.IsExpanded, False) Then
                _parent.IsExpanded = True
            End If
        End Set
    End Property

    Public Property InsertAfter As Boolean
        Get
            Return _insertAfter
        End Get
        Set(value As Boolean)
            If value = _insertAfter Then Return
            _insertAfter = value
            OnPropertyChanged("InsertAfter")
        End Set
    End Property
    Public Property InsertBefore As Boolean
        Get
            Return _insertBefore
        End Get
        Set(value As Boolean)
            If value = _insertBefore Then Return
            _insertBefore = value
            OnPropertyChanged("InsertBefore")
        End Set
    End Property

    Public Property InsertInside As Boolean
        Get
            Return _insertInside
        End Get
        Set(value As Boolean)
            If value = _insertInside Then Return
            _insertInside = value
            OnPropertyChanged("InsertInside")
        End Set
    End Property

    Public Property IsEditing As Boolean
        Get
            Return _isEditing
        End Get
        Set(value As Boolean)
            If value = _isEditing Then Return
            _isEditing = value
            OnPropertyChanged("IsEditing")
            OnPropertyChanged("IsNotEditing")
        End Set
    End Property

    ''' <summary>
    ''' Has no setter; the IsEditing setter raises this property's change too, so bindings to either
    ''' stay in step.
    ''' </summary>
    Public ReadOnly Property IsNotEditing() As Boolean
        Get
            Return Not IsEditing
        End Get
    End Property

    Public Property CanExpand As Boolean
        Get
            Return _canExpand
        End Get
        Set(value As Boolean)
            If value = _canExpand Then Return

            _canExpand = value
            ' Because IsExpanded depends on _canExpand, toggling CanExpand on a node whose flag is
            ' set changes its effective expansion. So ExpandEvent carries the new CanExpand value
            ' as the expanded state.
            If _isExpanded Then
                RaiseEvent ExpandEvent(Me, value)
                OnPropertyChanged("IsExpanded")
            End If
            OnPropertyChanged("CanExpand")
        End Set
    End Property

    ''' <summary>
    ''' Finds the sibling by its index in the parent's Children. Returns Nothing for a root or for
    ''' the last child.
    ''' </summary>
    Public ReadOnly Property NextNode() As ItemViewModel
        Get
            If Parent Is Nothing Then
                Return Nothing
            Else
                If Parent.LastChildren Is Me Then Return Nothing
                Return Parent.Children(Parent.Children.IndexOf(Me) + 1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirror of NextNode: Nothing for a root or for the first child, otherwise the sibling at
    ''' index minus one.
    ''' </summary>
    Public ReadOnly Property PreviousNode() As ItemViewModel
        Get
            If Parent Is Nothing Then
                Return Nothing
            Else
                If Parent.FirstChildren Is Me Then Return Nothing
                Return Parent.Children(Parent.Children.IndexOf(Me) - 1)
            End If
        End Get
    End Property

    Public Property Level As Integer
    Public ReadOnly Property LastChildren() As ItemViewModel
        Get
            If _children.Count > 0 Then
                Return _children(_children.Count - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property FirstChildren() As ItemViewModel
        Get
            If _children.Count > 0 Then
                Return _children(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Checks neither IsVisible nor IsExpanded. It returns the previous sibling, or else the
    ''' previous sibling of the nearest ancestor that has one.
    ''' </summary>
    Public ReadOnly Property PrevVisibleNode() As ItemViewModel
        Get
            If PreviousNode IsNot Nothing Then Return PreviousNode
            Dim cell = Parent
            While cell IsNot Nothing
                If cell.PreviousNode IsNot Nothing Then Return cell.PreviousNode
                cell = cell.Parent
            End While
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the next sibling, or else the next sibling of the nearest ancestor that has one, and
    ''' Nothing at the end of the tree.
    ''' </summary>
    Public ReadOnly Property NextVisibleNode() As ItemViewModel
        Get
            If NextNode IsNot Nothing Then Return NextNode
            Dim cell = Parent
            While cell IsNot Nothing
                If cell.NextNode IsNot Nothing Then Return cell.NextNode
                cell = cell.Parent
            End While
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Pre-order walk that descends only into visible, expanded nodes and skips hidden nodes
    ''' together with their subtrees. Example: if A is expanded with children A1 and A2 and has a
    ''' sibling B, then from A it returns A1, from A2 it returns B, and from the last node it
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property NextTrulyVisibleNode() As ItemViewModel
        Get
            Dim current As ItemViewModel = Me
            While True
                If current.IsVisible AndAlso current.IsExpanded AndAlso current.FirstChildren IsNot Nothing Then
                    current = current.FirstChildren
                ElseIf current.NextNode IsNot Nothing Then
                    current = current.NextNode
                Else
                    Dim ancestor = current.Parent
                    While ancestor IsNot Nothing AndAlso ancestor.NextNode Is Nothing
                        ancestor = ancestor.Parent
                    End While
                    If ancestor Is Nothing Then Return Nothing
                    current = ancestor.NextNode
                End If
                If current.IsVisible Then Exit While
            End While

            Return current
        End Get
    End Property

    ''' <summary>
    ''' Steps back through previous siblings and up through parents until a visible node is met.
    ''' Reaching the root with nothing earlier means this node is first.
    ''' </summary>
    Public ReadOnly Property IsFirstVisibleNode As Boolean
        Get
            If Not IsVisible Then Return False
            Dim current = Me
            Do
                If current.PreviousNode IsNot Nothing Then
                    current = current.PreviousNode
                ElseIf current.Parent IsNot Nothing Then
                    current = current.Parent
                Else
                    Return True
                End If
            Loop While current IsNot Nothing AndAlso Not current.IsVisible
            ' The loop leaves current visible, so this is True only when that node is at Level 0.
            ' A visible root therefore does not count as coming before, and the root's first
            ' visible child is first.
            Return Not (current IsNot Nothing AndAlso current.Level <> 0) OrElse Not current.IsVisible
        End Get
    End Property

    Public ReadOnly Property IsLastVisibleNode As Boolean
        Get
            ' A hidden node is never last; a visible one is last when no visible node follows it.
            If Not IsVisible Then Return False
            Return NextTrulyVisibleNode Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Climbs to the ancestor at Level 1: a Level 3 node returns its grandparent, a Level 1 node
    ''' returns itself, and a root returns Nothing.
    ''' </summary>
    Public ReadOnly Property ParentOfLevel1 As ItemViewModel
        Get
            If Level = 0 Then Return Nothing
            If Level = 1 Then Return Me
            Return Parent.ParentOfLevel1
        End Get
    End Property

#Region "'Events"

    ''' <summary>
    ''' Shared, so one handler receives changes from every node of every tree, with the node passed
    ''' as the first argument.
    ''' </summary>
    Friend Shared Event ExpandEvent(ByRef t As ItemViewModel, value As Boolean)
    Friend Shared Event Selected(ByRef T As ItemViewModel)
    Friend Shared Event Unselected(ByRef T As ItemViewModel)

#End Region

    Private _isExpanded As Boolean = False
    Private _isSelected As Boolean
    Private _isEditing As Boolean = False
    Private _insertAfter As Boolean = False
    Private _insertBefore As Boolean = False
    Private _insertInside As Boolean = False
    Private _canExpand As Boolean = True
    Private _canSuppress As Boolean
    Private _displayedName As String = ""
    Private _picturePath As String
    Private _picture As BitmapImage
    Private _toolTip As String = ""
    Private _IsVisible As Boolean = True
    Private _Icon As BitmapImage

    Protected Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Private _disposed As Boolean
    Private _textBlockStyle As String

    ''' <summary>
    ''' Clears only this node's Children list and its cached picture; the children themselves are
    ''' not disposed. A second call does nothing more because _disposed stays True.
    ''' </summary>
    Private Sub Dispose(disposing As Boolean)
        If Not _disposed AndAlso disposing Then
            _children.Clear()
            _picture = Nothing
        End If

        _disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
