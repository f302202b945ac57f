' The members take values 0 to 3, and with no Flags attribute, LeftAndRight is its own value
' rather than Left Or Right.
Namespace PowerPoint.ShapeManipulation.TableStyles
Public Enum CellHorizontalPosition
    Left
    Center
    Right
    LeftAndRight
End Enum
End Namespace
