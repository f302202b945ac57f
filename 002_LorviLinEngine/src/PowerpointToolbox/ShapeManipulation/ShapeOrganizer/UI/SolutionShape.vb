' Holds an icon size that is set once in the constructor and never changes afterward.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.UI
Public Class SolutionShape
    Public ReadOnly Property IconSize As Double

    Public Sub New(iconSize As Double)
        _IconSize = iconSize
    End Sub
End Class
End Namespace
