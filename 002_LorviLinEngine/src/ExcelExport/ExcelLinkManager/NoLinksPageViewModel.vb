' Backs the pane page shown when there are no links, and offers one command that starts a refresh
' of the link repository.
Imports System.Windows.Input
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager
    Public Class NoLinksPageViewModel
        Inherits NotifyPropertyChangedBase
        Implements IPageViewModel

        Private ReadOnly _refreshLinkRepositoryCommand As IRefreshLinkRepositoryCommand

        Public Sub New(refreshLinkRepositoryCommand As IRefreshLinkRepositoryCommand)
            ' The lambda reads _refreshLinkRepositoryCommand when the command runs, so assigning
            ' the field after creating the command still works.
            RefreshAllCommand = New ActionCommand(
                Sub()
                    ' The refresh task is not awaited, so the click returns at once.
                    _refreshLinkRepositoryCommand.ExecuteAsync().FireAndForget(Nothing)
                End Sub,
                True,
                "Excel Link Manager pane content loading"
            )

            _refreshLinkRepositoryCommand = refreshLinkRepositoryCommand
        End Sub

        Public Property RefreshAllCommand As ICommand

        ''' <summary>
        ''' This page has nothing to load, so initialization completes immediately.
        ''' </summary>
        Public Function TryInitializeAsync() As Task Implements IPageViewModel.TryInitializeAsync
            Return Task.CompletedTask
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
