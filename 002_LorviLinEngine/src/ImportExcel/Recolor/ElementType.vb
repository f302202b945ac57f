' Lists the elements a recolor applies to: font, border and fill.
Namespace ImportExcel.Recolor
    Public Enum ElementType
        Font
        Border
        Fill
    End Enum
End Namespace
