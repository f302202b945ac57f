' Older settings members inherited by ISettings; PowerBITimeout stays nullable so an absent value
' is distinguishable.
Namespace Config.AccountSettings.Settings
    Public Interface ILegacySettings

        Property RepositoryPath As String
        Property PowerBITimeout As Integer?
        Property LibraryRoots As List(Of LorviLin.Engine.LibraryV2.LibraryRoots.LibraryRootSettings)

    End Interface
End Namespace
