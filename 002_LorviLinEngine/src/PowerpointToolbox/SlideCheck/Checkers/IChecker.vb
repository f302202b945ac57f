' Non-generic base for checkers that carries only a name, so checkers of different location types
' can share one type.
Namespace PowerpointToolbox.SlideCheck.Checkers
Public Interface IChecker
    ReadOnly Property Name As String
End Interface
End Namespace
