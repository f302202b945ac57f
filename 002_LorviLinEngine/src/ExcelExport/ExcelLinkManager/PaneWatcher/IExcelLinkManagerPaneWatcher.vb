' Declares a watcher that registers task panes for each presentation and raises an event telling
' whether any pane is visible on the active presentation.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools

Namespace ExcelExport.ExcelLinkManager.PaneWatcher
Public Interface IExcelLinkManagerPaneWatcher

    Sub AddPaneToWatch(pane As CustomTaskPane, presentation As MsPowerPoint.Presentation)

    Event PanesVisibilityOnActivePresentationUpdated(val As PaneVisibility)
End Interface
End Namespace
