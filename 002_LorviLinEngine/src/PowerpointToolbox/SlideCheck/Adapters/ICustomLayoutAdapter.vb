' Wraps a custom layout, exposing its shapes as IShapeAdapter items.
Namespace PowerpointToolbox.SlideCheck.Adapters
    Public Interface ICustomLayoutAdapter
        ReadOnly Property Shapes As List(Of IShapeAdapter)
    End Interface
End Namespace
