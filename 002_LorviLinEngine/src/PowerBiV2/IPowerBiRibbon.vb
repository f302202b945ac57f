' Opens the Power BI import window or the update pane.
Namespace PowerBiV2
    Public Interface IPowerBiRibbon
        Sub OpenImportWindow()
        Sub OpenUpdatePane()
    End Interface
End Namespace
