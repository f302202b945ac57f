' Computes possible ISolution arrangements of shapes as an IEnumerable, which can be empty.
Imports LorviLin.Engine.PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model

Namespace PowerPoint.ShapeManipulation.ShapeProcessing
Public Interface IArrangedShapeSolutionFinder
    Function ComputePossibleSolutions() As IEnumerable(Of ISolution)
End Interface
End Namespace
