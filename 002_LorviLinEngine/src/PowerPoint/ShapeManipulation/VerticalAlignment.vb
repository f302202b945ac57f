' None comes first, so it is 0 and the default of an unset VerticalAlignment.
Namespace PowerPoint.ShapeManipulation
Public Enum VerticalAlignment
    None
    Top
    Middle
    Bottom
End Enum
End Namespace
