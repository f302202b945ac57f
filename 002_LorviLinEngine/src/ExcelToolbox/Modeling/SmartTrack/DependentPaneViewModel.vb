Namespace ExcelToolbox.Modeling.SmartTrack
<Reflection.Obfuscation(Feature:="default", Exclude:=True)>
Public Class DependentPaneViewModel
    Inherits PaneViewModel

    ''' <summary>
    ''' Builds the root node for the audited range, where the range is both the node's cell and its
    ''' origin, then loads its direct dependents.
    ''' </summary>
    Protected Overrides Function GetRootNodeViewModel(range As Microsoft.Office.Interop.Excel.Range) As NodeViewModel
        Dim root = New DependentNodeViewModel(
            New LorviLin.Engine.ExcelToolbox.Modeling.SmartTrack.DependentNode(range, range),
            Nothing,
            Me)
        Dim panel = New Tools.Excel.FormulaAnalysis.SeveralCellsDependentsWrapper(True, True)
        ' The first level of dependents is loaded synchronously between Save and Restore. Restore
        ' is in Finally, so the saved state is put back even when LoadChildren throws.
        Try
            'Needed because the following (root.LoadChildren) is the action that forces Excel to calculate the arrays properties of the studied cell.
            'So, if this action is done asynchronously, it might be not correctly set previously
            panel.Save()
            root.LoadChildren()
        Finally
            panel.Restore()
        End Try
        Return root
    End Function

    Friend Overrides Sub RefreshTree()
        LoadTreeViewModel()
    End Sub

    Public Overrides ReadOnly Property FormulaColorBrush As System.Windows.Media.Brush
        Get
            Return DefaultBrush
        End Get
    End Property
End Class
End Namespace
