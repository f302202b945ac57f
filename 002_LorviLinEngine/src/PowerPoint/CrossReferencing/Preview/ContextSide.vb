' Side of the surrounding context text, left or right.
Namespace PowerPoint.CrossReferencing.Preview
    Public Enum ContextSide
        Left
        Right
    End Enum
End Namespace
