' Expander panels are numbered 1 to 9 explicitly, so the default value 0 matches no member.
Namespace PowerPoint.TOCV3.UI.AdminLevelEdition
Public Enum Expanders
    Toc = 1
    SectionDivider = 2
    SubSectionDivider = 3
    Reminder = 4
    Breadcrumb = 5
    Appendix = 6
    AdvancedOptions = 7
    Templates = 8
    Footers = 9
End Enum
End Namespace
