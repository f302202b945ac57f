' Updates a list of visuals asynchronously, given slicer-edit counts per slicer type, and exposes
' a VisualUpdate event for results, an Updating flag and cancellation.
Imports LorviLin.Engine.PowerBiV2.Model

Namespace PowerBiV2.Service.Interface
    Public Interface IUpdateService
        ReadOnly Property Updating As Boolean
        Function UpdateVisualsAsync(paramsList As List(Of VisualUpdateParams), editSlicerStats As Dictionary(Of SlicerType, Integer)) As Task
        Event VisualUpdate(result As VisualUpdateResult)
        Sub CancelUpdate()
    End Interface
End Namespace
