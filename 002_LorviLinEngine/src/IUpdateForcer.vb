Imports LorviLin.Engine.Tools.AutoUpdate
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow

''' <summary>
''' Adds forced installs to IUpdater. Per its doc, ForceUpdate returns the new temporary
''' directory as a String.
''' </summary>
Public Interface IUpdateForcer
    Inherits IUpdater

    ''' <summary>
    ''' Force the update to the specific version
    ''' </summary>
    ''' <param name="version"></param>
    ''' <remarks></remarks>
    Sub DownloadAndForceInstallOf(version As IUpdate, statusDisplay As IStatusDisplay)

    ''' <summary>
    ''' Remove lorvilin plugins and add ins and launch powerpoint
    ''' </summary>
    ''' <returns>new temp directory created, false otherwise</returns>
    ''' <remarks></remarks>
    Function ForceUpdate() As String

    ''' <summary>
    ''' Close current running office applications and restart lorvilin
    ''' </summary>
    Sub TryForceUpdateByClosingOtherApps()

End Interface
