' Pane contract to refresh itself and toggle handler monitoring by visibility.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
    Public Interface IArrangePane
        Sub UpdateMonitoringStatesOfHandlers(visible As Boolean)
        Sub RefreshPane()
    End Interface
End Namespace
