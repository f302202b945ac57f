' Builds commands that open a StructuredPath in the system file browser, each wrapped in an
' EngineActionCommand with a "Show … in …" label. The folder and file variants share one private
' builder that records a stats action before showing the path. The cache variant shows the path
' without any tracking.
Imports System.Windows.Input
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.Tools.LorviLinTheme
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.UI.Tree.ViewModel.Explorer
Public Class ExplorerCommandFactory

#Region " Methods "

    Public Shared Function CreateShowFolderCommand(path As StructuredPath) As ICommand
        Return CreateShowInExplorerCommand(path, True)
    End Function

    Public Shared Function CreateShowFileCommand(path As StructuredPath) As ICommand
        Return CreateShowInExplorerCommand(path, False)
    End Function

    Private Shared Function CreateShowInExplorerCommand(path As StructuredPath, isFolder As Boolean) As ICommand
        ' The action is picked before the lambda is built, so the closure captures a fixed value:
        ' isFolder True maps to the folder action.
        Dim action As LorviLinActions = If(isFolder, LorviLinActions.LibShowFolderInExplorer, LorviLinActions.LibShowFileInExplorer)

        Dim label As String = String.Format("Show {0} in explorer", path)

        Return New Commands.EngineActionCommand(
            Sub()
                StatsTracker.TrackSingleAction(action)
                path.ShowInExplorer(isFolder)
            End Sub,
            label,
            Nothing)
    End Function

    ''' <summary>
    ''' Takes isFolder first, unlike the other public factories, and never calls StatsTracker.
    ''' </summary>
    Public Shared Function CreateShowInCacheCommand(isFolder As Boolean, path As StructuredPath) As ICommand
        Dim label As String = String.Format("Show {0} in cache", path)

        Return New Commands.EngineActionCommand(
            Sub() path.ShowInExplorer(isFolder),
            label,
            Nothing)
    End Function

#End Region

End Class

End Namespace
