' Four alignment sides: top, left, bottom and right.
Namespace PowerpointToolbox.SlideCheck
    Public Enum AlignmentType
        Top
        Left
        Bottom
        Right
    End Enum
End Namespace
