Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service
    ''' <summary>
    ''' Updates the shape found by slide ID and shape ID, and returns an Integer.
    ''' </summary>
    Friend Interface IShapeService
        Function UpdateShape(presentation As Presentation, slideId As Integer, shapeId As Integer) As Integer
    End Interface
End Namespace
