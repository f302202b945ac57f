' Applies or removes a toolbar color and holds a LastColor property.
Namespace PowerPoint.ColorsToolbar.ColorsAppliers
    Public Interface IColorApplier
        Property LastColor As Drawing.Color

        Sub Apply(color As Drawing.Color)
        Sub Remove()
    End Interface
End Namespace
