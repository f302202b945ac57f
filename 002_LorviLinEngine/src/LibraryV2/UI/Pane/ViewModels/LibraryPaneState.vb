' Library pane states, from at least one accessible library to no library at all.
Namespace LibraryV2.UI.Pane.ViewModels

    Public Enum LibraryPaneState
        AtLeastOneAccessibleLibrary
        AllLibrariesConfiguredButNoneAccessible
        NoLibrary
    End Enum

End Namespace
