' The add-in host: task panes, a helper, an async updater and an OAuth2 service factory. It also
' provides startup, shutdown and shortcut hooks, an Office version check and engine creation.
Imports LorviLin.Common.Enums

Namespace OfficeAddin

    Public Interface ILorviLinAddIn

        ReadOnly Property CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
        ReadOnly Property LorviLinAddInHelper As LorviLinAddIn.LorviLinAddInHelper
        ReadOnly Property LorviLinAsyncUpdater As LorviLinAddIn.LorviLinAsyncUpdater

        ReadOnly Property OAuth2ServiceFactory As OAuth2ServiceFactory

        Sub InitializeShortCuts()
        Sub SpecificAddInStartup()
        Sub SpecificAddInShutdown()
        Function IsOfficeVersionEqualOrAbove(officeVersion As OfficeVersions) As Boolean
        Function CreateCodeEngine() As IEngine

    End Interface

End Namespace
