' Two-state result from the pane watcher: no pane visible, or at least one pane visible.
Namespace ExcelExport.ExcelLinkManager.PaneWatcher
Public Enum PaneVisibility

    NoPaneVisible
    AtLeastOneVisiblePane

End Enum
End Namespace
