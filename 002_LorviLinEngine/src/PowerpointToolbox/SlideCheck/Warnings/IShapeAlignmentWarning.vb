Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck.Warnings
''' <summary>
''' Warning corresponding to a group of Shapes with horizontal or vertical alignment problems
''' </summary>
Public Interface IShapeAlignmentWarning
    Inherits IWarning(Of SlideLocation)

    ''' <summary>
    ''' The warning is located on a SlideLocation because it spans every shape in this list.
    ''' </summary>
    ReadOnly Property WarningShapes As List(Of IShapeFromSlide)

    ReadOnly Property AlignmentType As AlignmentType

End Interface
End Namespace
