' Computes candidate arrangements for shapes in a container under a margin mode, returned as
' ISolution values.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    Public Interface IOrganizer
        Function ComputeSolutions(shapes As List(Of Shape), container As Container, fillmode As ArrangeMarginModes) As IEnumerable(Of ISolution)
    End Interface
End Namespace
