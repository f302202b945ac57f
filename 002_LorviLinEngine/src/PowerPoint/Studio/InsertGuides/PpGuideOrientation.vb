' Guide orientations take the explicit values 1 and 2, so 0 matches no member.
Namespace PowerPoint.Studio.InsertGuides
Public Enum PpGuideOrientation
    PpHorizontalGuide = 1
    PpVerticalGuide = 2
End Enum
End Namespace
