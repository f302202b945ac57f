' Tells a breadcrumb shape for the current section (0) apart from those for the other sections
' (1).
Namespace PowerpointToolbox.TOCV3
Public Enum BreadcrumbShapeType
    CurrentSection = 0
    OthersSections = 1
End Enum
End Namespace
