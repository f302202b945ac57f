' Filters a shape list, returning it without the shapes judged to be headers or footers.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Algorithms
    Public Interface ITocHeaderOrFooterDetector
        Function RemoveHeadersAndFootersFromList(shapeList As IList(Of Microsoft.Office.Interop.PowerPoint.Shape)) As IList(Of Microsoft.Office.Interop.PowerPoint.Shape)
    End Interface
End Namespace
