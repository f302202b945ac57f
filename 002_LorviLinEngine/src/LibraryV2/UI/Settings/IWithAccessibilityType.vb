' An accessibility type that may be absent, given as a nullable enum.
Imports LorviLin.Common.Enums

Namespace LibraryV2.UI.Settings
    Public Interface IWithAccessibilityType
        ReadOnly Property AccessibilityType As AccessibilityType?
    End Interface
End Namespace
