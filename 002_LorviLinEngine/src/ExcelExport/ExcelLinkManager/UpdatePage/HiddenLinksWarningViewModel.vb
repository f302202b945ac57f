' Tracks whether the hidden-links warning is shown. The warning is hidden when the close command
' runs, or when the link repository first reports updated links. Hiding always goes through the
' ShowMessage setter, so bound views are notified.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport.ExcelLinkManager.Repository
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace ExcelExport.ExcelLinkManager.UpdatePage
Public Class HiddenLinksWarningViewModel
    Inherits NotifyPropertyChangedBase

    Private _showMessage As Boolean
    Private ReadOnly _linksRepository As ILinkRepository
    Public Property CloseCommand As ICommand

    Public Sub New(linksRepository As ILinkRepository)
        CloseCommand = New ActionCommand(AddressOf HideMessage, True, "Close HiddenLinksWarning Message")
        _showMessage = ShowMessage
        _linksRepository = linksRepository
        AddHandler _linksRepository.LinksUpdated, AddressOf HandleLinksUpdated
    End Sub

    Public Property ShowMessage As Boolean
        Get
            Return _showMessage
        End Get
        Set(value As Boolean)
            ' The equality guard stops a notification when the value has not changed, so repeated
            ' hides raise nothing.
            If _showMessage = value Then Return
            _showMessage = value
            NotifyPropertyChanged("ShowMessage")
        End Set
    End Property

    Private Sub HandleLinksUpdated(updates As IList(Of LinkUpdate))
        ' The handler unsubscribes itself, so only the first LinksUpdated event hides the message
        ' and later updates are ignored.
        RemoveHandler _linksRepository.LinksUpdated, AddressOf HandleLinksUpdated
        HideMessage()
    End Sub

    Private Sub HideMessage()
        ShowMessage = False
    End Sub
End Class
End Namespace
