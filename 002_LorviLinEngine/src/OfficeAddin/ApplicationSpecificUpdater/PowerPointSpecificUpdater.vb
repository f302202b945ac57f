' Runs the PowerPoint part of the add-in update by handing off to two injected template services:
' one fetches library templates, and the other installs whichever of them are pending.
Imports LorviLin.Engine.Config.UpdateSystem.ConfigurationFromLibraries.Templates

Namespace OfficeAddin.ApplicationSpecificUpdater
Public Class PowerPointSpecificUpdater
    Implements IApplicationSpecificUpdater

    Private ReadOnly _libraryTemplatesDownloader As LibraryTemplatesDownloader
    Private ReadOnly _libraryTemplatesUpdater As LibraryTemplatesUpdater

    Sub New(
           libraryTemplatesDownloader As LibraryTemplatesDownloader,
           libraryTemplatesUpdater As LibraryTemplatesUpdater)
        _libraryTemplatesDownloader = libraryTemplatesDownloader
        _libraryTemplatesUpdater = libraryTemplatesUpdater
    End Sub

    ''' <summary>
    ''' Download runs first so that templates fetched in this run are already pending when
    ''' installation starts.
    ''' </summary>
    Public Sub Execute() Implements IApplicationSpecificUpdater.Execute
        _libraryTemplatesDownloader.TryDownloadLibraryTemplates()
        _libraryTemplatesUpdater.TryInstallPendingLibraryTemplates()
    End Sub
End Class
End Namespace
