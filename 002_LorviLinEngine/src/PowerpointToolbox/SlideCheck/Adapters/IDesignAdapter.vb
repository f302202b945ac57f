' Wraps a design, exposing its font names and slide master.
Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface IDesignAdapter
        ReadOnly Property FontNames As List(Of String)
        ReadOnly Property SlideMaster As IMasterAdapter
    End Interface
End Namespace
