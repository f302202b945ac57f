' A place in a presentation that a warning points to: its presentation, its slide and a rectangle
' that carries rotation, plus a Focus action.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.Tools.Powerpoint

Namespace PowerpointToolbox.SlideCheck.Locations
Public Interface ILocation
    ReadOnly Property Presentation As IPresentationAdapter
    ReadOnly Property Slide As ISlideAdapter
    ReadOnly Property Rectangle As RectangleWithRotation
    Sub Focus()
End Interface
End Namespace
