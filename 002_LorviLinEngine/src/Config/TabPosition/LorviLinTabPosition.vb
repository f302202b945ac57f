' Two tab positions, First and Last, valued 0 and 1.
Namespace Config.TabPosition
    Public Enum LorviLinTabPosition
        First
        Last
    End Enum
End Namespace
