' Generic checker: Check inspects one location of type T and returns warnings typed to the base
' ILocation, while the inherited IChecker supplies the name.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Checkers
Public Interface IChecker(Of T As ILocation)
    Inherits IChecker
    Function Check(location As T) As IEnumerable(Of IWarning(Of ILocation))
End Interface
End Namespace
