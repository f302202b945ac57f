Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Media

Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>
    ''' One row of a SmartTrack tree. This base shows a cell's precedents: its children are read from
    ''' its node the first time the tree asks for them. Selecting a row shows its place in the
    ''' formula and takes Excel to its cell.
    ''' </summary>
    <Reflection.Obfuscation(Feature:="default", Exclude:=True)>
    Public Class NodeViewModel
        Implements INotifyPropertyChanged

        Private ReadOnly _parent As NodeViewModel
        Private _children As ObservableCollection(Of NodeViewModel)
        Private _isExpanded As Boolean
        Private _isSelected As Boolean

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New(node As INode)
            Me.Node = node
        End Sub

        ''' <summary>parent is Nothing for the root node.</summary>
        Public Sub New(node As INode, parent As NodeViewModel, ownerPaneViewModel As PaneViewModel)
            Me.New(node)
            _parent = parent
            PaneViewModel = ownerPaneViewModel
        End Sub

        Public ReadOnly Property Node As INode

        Public Property PaneViewModel As PaneViewModel

        Public ReadOnly Property DisplayName As String
            Get
                Return Node.DisplayName
            End Get
        End Property

        Public ReadOnly Property DisplayAddress As String
            Get
                Return Node.DisplayAddress
            End Get
        End Property

        Public ReadOnly Property DisplayValue As String
            Get
                Return Node.DisplayValue?.DisplayValue
            End Get
        End Property

        Public ReadOnly Property Icon As Icon
            Get
                Return Node.Icon
            End Get
        End Property

        Public Overridable ReadOnly Property Parent As NodeViewModel
            Get
                Return _parent
            End Get
        End Property

        Public Overridable ReadOnly Property Children As ObservableCollection(Of NodeViewModel)
            Get
                If _children Is Nothing Then _children = GetChildren()
                Return _children
            End Get
        End Property

        ''' <summary>A cell whose value is an Excel error shows in the error brush.</summary>
        Public Overridable ReadOnly Property Foreground As Brush
            Get
                Return If(Node.DisplayValue IsNot Nothing AndAlso Node.DisplayValue.ErrorCode <> 0, PaneViewModel.ErrorBrush, PaneViewModel.DefaultBrush)
            End Get
        End Property

        Public Property IsExpanded As Boolean
            Get
                Return _isExpanded
            End Get
            Set(value As Boolean)
                If _isExpanded = value Then Return
                _isExpanded = value
                OnPropertyChanged(NameOf(IsExpanded))
                OnIsExpandedChanged(value)
            End Set
        End Property

        ''' <summary>A newly selected row is shown in the formula bar of the pane and its cell is shown in Excel.</summary>
        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                If _isSelected = value Then Return
                _isSelected = value
                OnPropertyChanged(NameOf(IsSelected))
                SignalNodeUnderStudyIfIsSelected()
                If value Then Engine.Excel.TryToForSmartTrackActions(Sub() Focus(), False, "SmartTrack - Select node")
            End Set
        End Property

        ''' <summary>The node's children, as rows of this tree; a node that gives none has none.</summary>
        Public Function GetChildren() As ObservableCollection(Of NodeViewModel)
            Dim nodes = Node.Children()
            If nodes Is Nothing Then Return New ObservableCollection(Of NodeViewModel)
            Return New ObservableCollection(Of NodeViewModel)(nodes.Select(Function(child) CreateChild(child)))
        End Function

        ''' <summary>
        ''' Takes Excel to the node's cell. What the node says must be redone then is redone: its own
        ''' children, or the whole tree.
        ''' </summary>
        Public Sub Focus()
            Select Case Node.Focus()
                Case RefreshScenario.Node
                    _children = GetChildren()
                    OnPropertyChanged(NameOf(Children))
                Case RefreshScenario.Tree
                    PaneViewModel.RefreshTree()
            End Select
        End Sub

        Protected Overridable Sub OnIsExpandedChanged(val As Boolean)
        End Sub

        Protected Overridable Function CreateChild(node As INode) As NodeViewModel
            Return New NodeViewModel(node, Me, PaneViewModel)
        End Function

        Protected Overridable Sub SignalNodeUnderStudyIfIsSelected()
            If IsSelected Then PaneViewModel.SetNodeUnderStudy(Me, Node.PositionInParentFormula)
        End Sub

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
