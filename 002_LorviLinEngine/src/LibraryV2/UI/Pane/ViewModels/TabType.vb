' The two tab kinds of the pane: library and favorite.
Namespace LibraryV2.UI.Pane.ViewModels
    Public Enum TabType
        Library
        Favorite
    End Enum
End Namespace
