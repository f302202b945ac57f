' The two horizontal display directions, left and right.
Namespace Onboarding.UI.Helpers
    Public Enum DisplayDirection
        Left
        Right
    End Enum
End Namespace
