' Updates a slide shape found by slide and shape id, or inserts a bitmap scaled to a width.
Imports Microsoft.Office.Interop.PowerPoint

Namespace PowerBi.Service
    Friend Interface IShapeService
        Function UpdateShape(presentation As Presentation, slideId As Integer, shapeId As Integer) As Integer
        ''' <summary>
        ''' If no height is given, -1 is passed, and top and left are 0.
        ''' </summary>
        Function InsertScaledBitmap(slide As Slide, width As Single, Optional height As Single = -1, Optional top As Single = 0, Optional left As Single = 0) As Shape
    End Interface
End Namespace
