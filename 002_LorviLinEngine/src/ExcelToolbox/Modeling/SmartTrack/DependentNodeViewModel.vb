' Tree node view model for the dependents side of SmartTrack. Each node keeps its parent and a
' children collection that gets replaced when reloaded. Expanding a node queues one background
' call on the main dispatcher. That call loads the children of each of the node's children between
' a SeveralCellsDependentsWrapper Save and Restore, then gives keyboard focus back to the tree
' view. CreateChild passes along the same PaneViewModel, so every node in a tree reports to one
' pane.
Imports LorviLin.Common.Extensions

Namespace ExcelToolbox.Modeling.SmartTrack
<Reflection.Obfuscation(Feature:="default", Exclude:=True)>
Public Class DependentNodeViewModel

    Inherits NodeViewModel

    Private ReadOnly _parent As DependentNodeViewModel
    ''' <summary>
    ''' Set on the first expansion and never cleared, so a node loads its grandchildren at most
    ''' once, even after being collapsed and expanded again.
    ''' </summary>
    Private _grandChildrenCalculationLaunched As Boolean
    ''' <summary>
    ''' Not ReadOnly because LoadChildren replaces the whole instance instead of changing its
    ''' contents.
    ''' </summary>
    Private _children As System.Collections.ObjectModel.ObservableCollection(Of NodeViewModel) = New ObjectModel.ObservableCollection(Of NodeViewModel)

    Public Overrides ReadOnly Property Parent As NodeViewModel
        Get
            Return _parent
        End Get
    End Property

    Public Overrides ReadOnly Property Children As System.Collections.ObjectModel.ObservableCollection(Of NodeViewModel)
        Get
            Return _children
        End Get
    End Property

    Protected Overrides Sub OnIsExpandedChanged(val As Boolean)
        ' Only expansion starts loading; collapsing does nothing.
        If val Then LoadGrandChildrenAsync()
    End Sub

    Private Sub LoadGrandChildren()
        Dim cellsDependentsList = New Tools.Excel.FormulaAnalysis.SeveralCellsDependentsWrapper(True, True)
        Try
            cellsDependentsList.Save()  'Needed because the following (child.LoadChildren) is the action that forces Excel to calculate the arrays properties of the studied cell.
            'So, if this action is done asynchronously, it might be not correctly set previously
            For Each child As DependentNodeViewModel In Children  'This cast will work as NodeViewModel is a class (not a struct)
                child.LoadChildren()
            Next
        Finally
            ' In Finally so the saved state is put back even if a child's LoadChildren throws
            ' partway through the loop.
            cellsDependentsList.Restore()
        End Try
        SmartTrackHostForm.ForceTreeViewFocus()
    End Sub

    Private Sub LoadGrandChildrenAsync()
        ' Guard plus flag set before scheduling, so a second expansion while the first load is
        ' still queued does not queue another.
        If _grandChildrenCalculationLaunched Then Exit Sub
        _grandChildrenCalculationLaunched = True
        ' The caller returns at once; the load runs later on the main dispatcher, wrapped in
        ' Engine.Excel.TryToForSmartTrackActions with the label shown.
        Engine.Instance.MainThreadDispatcher.InvokeAsync(
                Sub()
                    Engine.Excel.TryToForSmartTrackActions(
                        Sub()
                            LoadGrandChildren()
                        End Sub,
                        False, "SmartTrack - Load grandchildren")
                End Sub,
                System.Windows.Threading.DispatcherPriority.Background).FireAndForget()
        'Do it in Background with a lower priority
    End Sub

    Public Sub LoadChildren()
        _children = GetChildren()
        ' Both notifications are needed because the collection object itself changed, so bindings
        ' must re-read Children instead of waiting for item events.
        OnPropertyChanged(NameOf(Children))
        OnPropertyChanged(NameOf(IsExpanded))
    End Sub

    Friend Sub New(ByVal model As INode, ByVal parent As DependentNodeViewModel, ownerPaneViewModel As PaneViewModel)
        MyBase.New(model)
        _parent = parent
        Me.PaneViewModel = ownerPaneViewModel
    End Sub

    Public Overrides ReadOnly Property Foreground As System.Windows.Media.Brush
        Get
            ' Only a DisplayValue whose ErrorCode differs from ToStringErrorCode.NA gets the
            ' pane's error brush; every other node uses the default brush.
            Return If(Node.DisplayValue.ErrorCode <> ToStringErrorCode.NA, PaneViewModel.ErrorBrush, PaneViewModel.DefaultBrush)
        End Get
    End Property

    Protected Overrides Function CreateChild(ByVal rangeNode As INode) As NodeViewModel
        Return New DependentNodeViewModel(rangeNode, Me, Me.PaneViewModel)
    End Function

    Protected Overrides Sub SignalNodeUnderStudyIfIsSelected()
        ' An unselected node reports nothing; a selected one passes itself and
        ' Node.PositionInParentFormula to the pane.
        If IsSelected Then PaneViewModel.SetNodeUnderStudy(Me, Node.PositionInParentFormula)
    End Sub
End Class
End Namespace
