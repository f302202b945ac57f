' Arrangement kinds, numbered explicitly from 1 to 6, with Original last.
Namespace PowerpointToolbox.ShapeManipulation.ShapeOrganizer.Model
    Public Enum SolutionType
        RectangleBased = 1
        LineBased = 2
        ColumnBased = 3
        FillLine = 4
        FillColumn = 5
        Original = 6
    End Enum
End Namespace
