Imports LorviLin.Common.Attributes

Namespace PowerBiV2.Model
    ''' <summary>
    ''' The update pane's request to update visuals, with how many slicers of each kind the user
    ''' edited before.
    ''' </summary>
    <SerializedIn("Exchanges with TypeScript", Method.Json)>
    Public Class UpdateVisualsPayload
        Public Property Visuals As List(Of VisualUpdateParams)
        Public Property EditSlicerStats As Dictionary(Of SlicerType, Integer)
    End Class
End Namespace
