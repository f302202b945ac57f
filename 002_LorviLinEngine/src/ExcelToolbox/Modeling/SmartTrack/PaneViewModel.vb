Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Media
Imports LorviLin.Engine.Tools.Excel

Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>
    ''' A SmartTrack pane: the tree grown from the audited cell, and the formula of the row under
    ''' study cut in three so that the part the row stands for can be highlighted.
    ''' </summary>
    <Reflection.Obfuscation(Feature:="default", Exclude:=True)>
    Public MustInherit Class PaneViewModel
        Implements INotifyPropertyChanged

        Private _auditedRange As Microsoft.Office.Interop.Excel.Range
        Private _rootNodeViewModel As NodeViewModel
        Private _formulaStart As String = String.Empty
        Private _formulaMiddle As String = String.Empty
        Private _formulaEnd As String = String.Empty

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>Raised once the highlighted part of the formula has changed, for the view to scroll to it.</summary>
        Public Event BringHighlightRunIntoView()

        ''' <summary>
        ''' Sheets the panes showed to reach a cell; shared by both panes, put back when a pane is
        ''' hidden.
        ''' </summary>
        Public Shared ReadOnly Property SheetVisibilitySwitcher As New RangeVisibilitySwitcher()

        ''' <summary>Set by the view: the tree's selected row, or Nothing.</summary>
        Public Property GetSelectedItemOrNothing As Func(Of NodeViewModel)

        Public ReadOnly Property DefaultBrush As Brush = Brushes.Black
        Public ReadOnly Property ErrorBrush As Brush = Brushes.Red

        ''' <summary>The brush of the formula under study; the default one unless a pane says otherwise.</summary>
        Public Overridable ReadOnly Property FormulaColorBrush As Brush
            Get
                Return DefaultBrush
            End Get
        End Property

        ''' <summary>The tree's only top row, as the tree view lists it.</summary>
        Public ReadOnly Property RootNodes As New ObservableCollection(Of NodeViewModel)

        Public Property RootNodeViewModel As NodeViewModel
            Get
                Return _rootNodeViewModel
            End Get
            Private Set(value As NodeViewModel)
                _rootNodeViewModel = value
                RootNodes.Clear()
                If value IsNot Nothing Then RootNodes.Add(value)
                OnPropertyChanged(NameOf(RootNodeViewModel))
            End Set
        End Property

        Public ReadOnly Property FormulaStart As String
            Get
                Return _formulaStart
            End Get
        End Property

        Public ReadOnly Property FormulaMiddle As String
            Get
                Return _formulaMiddle
            End Get
        End Property

        Public ReadOnly Property FormulaEnd As String
            Get
                Return _formulaEnd
            End Get
        End Property

        Protected MustOverride Function GetRootNodeViewModel(range As Microsoft.Office.Interop.Excel.Range) As NodeViewModel

        ''' <summary>Grows the tree again from the audited cell.</summary>
        Friend Overridable Sub RefreshTree()
            LoadTreeViewModel()
        End Sub

        ''' <summary>
        ''' Audits the active cell, or the cell audited last when asked and there is one, and grows the
        ''' tree from it.
        ''' </summary>
        Public Sub LoadTree(auditLastCell As Boolean)
            If Not auditLastCell OrElse _auditedRange Is Nothing Then _auditedRange = Engine.Excel.Application.ActiveCell
            LoadTreeViewModel()
        End Sub

        Public Sub StartEngineAndRefreshTree()
            Engine.Excel.TryToForSmartTrackActions(AddressOf RefreshTree, True, "SmartTrack - Refresh")
        End Sub

        ''' <summary>Grows the tree again from the audited cell, its first level shown, the root's formula under study.</summary>
        Protected Sub LoadTreeViewModel()
            If _auditedRange Is Nothing Then Return
            Dim root = GetRootNodeViewModel(_auditedRange)
            RootNodeViewModel = root
            root.IsExpanded = True
            SetNodeUnderStudy(root, Nothing)
        End Sub

        ''' <summary>
        ''' Shows the formula the row was read from (its parent's, the row's own for the root), the
        ''' part at <paramref name="position"/> standing apart; without a position the whole formula
        ''' shows plain.
        ''' </summary>
        Public Sub SetNodeUnderStudy(node As NodeViewModel, position As SubStringPosition)
            Dim formula = If(If(node.Parent?.Node, node.Node).DisplayFormula, String.Empty)
            If position Is Nothing OrElse position.Start < 0 OrElse position.Start + position.Length > formula.Length Then
                SetFormulaParts(formula, String.Empty, String.Empty)
            Else
                SetFormulaParts(formula.Substring(0, position.Start),
                                formula.Substring(position.Start, position.Length),
                                formula.Substring(position.Start + position.Length))
            End If
            RaiseEvent BringHighlightRunIntoView()
        End Sub

        Private Sub SetFormulaParts(start As String, middle As String, [end] As String)
            _formulaStart = start
            _formulaMiddle = middle
            _formulaEnd = [end]
            OnPropertyChanged(NameOf(FormulaStart))
            OnPropertyChanged(NameOf(FormulaMiddle))
            OnPropertyChanged(NameOf(FormulaEnd))
        End Sub

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
