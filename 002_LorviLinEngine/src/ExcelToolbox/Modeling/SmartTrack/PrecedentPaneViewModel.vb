Namespace ExcelToolbox.Modeling.SmartTrack
    ''' <summary>The precedents pane: the audited cell, then what its formula reads, level by level.</summary>
    <Reflection.Obfuscation(Feature:="default", Exclude:=True)>
    Public Class PrecedentPaneViewModel
        Inherits PaneViewModel

        Protected Overrides Function GetRootNodeViewModel(range As Microsoft.Office.Interop.Excel.Range) As NodeViewModel
            Return New NodeViewModel(New RangeNode(range, Nothing), Nothing, Me)
        End Function
    End Class
End Namespace
