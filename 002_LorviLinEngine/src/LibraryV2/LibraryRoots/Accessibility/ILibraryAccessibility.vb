' Library access checks: existence, accessibility, read-only state, whether it belongs in the
' tree, the accessibility type, and whether the user is admin.
Imports LorviLin.Common.Enums

Namespace LibraryV2.LibraryRoots.Accessibility
    Public Interface ILibraryAccessibility
        ReadOnly Property UserIsAdmin As Boolean

        Function LibraryExists() As Boolean
        Function LibraryIsAccessible() As Boolean
        Function GetAccessibility() As AccessibilityType
        Function ShouldBeInTree() As Boolean
        Function LibraryIsReadOnly() As Boolean
    End Interface
End Namespace
