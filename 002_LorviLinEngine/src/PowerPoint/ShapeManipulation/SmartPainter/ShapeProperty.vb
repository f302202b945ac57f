Namespace PowerPoint.ShapeManipulation.SmartPainter
''' <summary>
''' Define the different elements from a shape or a shaperange
''' </summary>
Public Enum ShapeProperty
    ''' <summary>
    ''' Members come in groups: horizontal positions, vertical positions, size, aspect lock, then
    ''' Format.
    ''' </summary>
    Left
    Center
    Right
    Top
    Middle
    Bottom
    Width
    Height
    LockAspectRatio
    Format
End Enum
End Namespace
