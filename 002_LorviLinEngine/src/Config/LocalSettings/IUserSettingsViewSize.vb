' Four integer library view sizes, one per item kind, with favorites kept separately.
Namespace Config.LocalSettings
    Public Interface IUserSettingsViewSize

        Property LibraryPptItemViewSize As Integer
        Property LibraryFavoritePptItemViewSize As Integer
        Property LibraryXlsItemViewSize As Integer
        Property LibraryWrdItemViewSize As Integer

    End Interface
End Namespace
