' None comes first, so it is 0 and the default of an unset HorizontalAlignment.
Namespace PowerPoint.ShapeManipulation
Public Enum HorizontalAlignment
    None
    Left
    Center
    Right
End Enum
End Namespace
