' Levels of update restriction: none (0), limited (1) and deactivated (2).
Namespace Tools.AutoUpdate.WebUpdate
Public Enum UpdateRestriction
    None = 0
    Limited = 1
    Deactivated = 2
End Enum
End Namespace
