' A location narrowed to one slide shape, with the shape, its ID as a string and a parent offset
' given as a named (Top, Left) tuple.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Locations
Public Interface IShapeLocation
    Inherits ILocation

    ReadOnly Property Shape As IShapeFromSlide
    ReadOnly Property ParentOffset As (Top As Single, Left As Single)
    ReadOnly Property ShapeID As String
End Interface

End Namespace
