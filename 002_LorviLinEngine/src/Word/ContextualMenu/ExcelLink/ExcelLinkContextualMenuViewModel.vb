' Backs the contextual menu window by exposing the menu text, a close command and a link command,
' and by telling the view through ShouldBeClosed when to go away. A global keyboard hook closes
' the menu on key presses. Any Deleted notification from the service marks the menu for closing
' and detaches both handlers. Closing goes through the service, so the window closes in response
' to its own Deleted event.
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Excel
Imports LorviLin.Engine.Excel.Hooks
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace Word.ContextualMenu.ExcelLink
  Public Class ExcelLinkContextualMenuViewModel : Inherits NotifyPropertyChangedBase

    Private ReadOnly _eventKeyBoard As KeyboardHook
    Private ReadOnly _creationDate As Date
    Private ReadOnly _excelLinkContextualMenu As ExcelLinkContextualMenu
    Private ReadOnly _excelLinkContextualMenuService As ExcelLinkContextualMenuService

    Public Sub New(excelLinkContextualMenu As ExcelLinkContextualMenu, excelLinkContextualMenuService As ExcelLinkContextualMenuService,
                   linkPastedShapeCommand As PowerPoint.ContextualMenu.ExcelLinkContextualMenu.LinkPastedShapeToExcelCommand)
      _excelLinkContextualMenu = excelLinkContextualMenu
      _excelLinkContextualMenuService = excelLinkContextualMenuService
      _eventKeyBoard = New KeyboardHook
      ' The creation time lets key presses in the first 500 ms after the menu opens be ignored.
      _creationDate = Date.Now
      CloseCommand = New ActionCommand(AddressOf CloseMenu, True, "Excel Link Contextual Menu - Close")
      ' This command is built from CloseCommand and the link command through FollowedBy.
      LinkToCopiedShapeCommand = CloseCommand.FollowedBy(linkPastedShapeCommand)

      AddHandlers()
    End Sub

    Private Sub AddHandlers()
      AddHandler _eventKeyBoard.KeyPressed, AddressOf CloseMenuIfNotOpenRecently
      AddHandler _excelLinkContextualMenuService.Deleted, AddressOf OnContextualMenuDeleted
    End Sub

    Private Sub RemoveHandlers()
      RemoveHandler _eventKeyBoard.KeyPressed, AddressOf CloseMenuIfNotOpenRecently
      _eventKeyBoard.Clear()
      RemoveHandler _excelLinkContextualMenuService.Deleted, AddressOf OnContextualMenuDeleted
    End Sub

    ''' <summary>
    ''' The argument is not checked, so deleting any menu in the service closes this one.
    ''' </summary>
    Private Sub OnContextualMenuDeleted(excellinkcontextualmenu As ExcelLinkContextualMenu)
      ShouldBeClosed = True
    End Sub

    Private Sub CloseMenuIfNotOpenRecently(key As System.Windows.Forms.Keys)
      ' For example, a key pressed 300 ms after creation is ignored, while one pressed at 600 ms
      ' deletes the menu.
      If Date.Now - _creationDate > TimeSpan.FromMilliseconds(500) Then
        CloseMenu()
      End If
    End Sub

    Public ReadOnly Property MenuMessage As String
      Get
        Return Messages.Instance.Excel.LinkContextualMenu.LinkToExcel
      End Get
    End Property

    Private _shouldBeClosed As Boolean

    Public Property ShouldBeClosed As Boolean
      Get
        Return _shouldBeClosed
      End Get
      Set(value As Boolean)
        _shouldBeClosed = value
        If _shouldBeClosed Then
          ' Detaching here and clearing the hook stop further key presses and Deleted events from
          ' reaching a menu that is already closing.
          RemoveHandlers()
        End If

        NotifyPropertiesChanged(NameOf(ShouldBeClosed))
      End Set
    End Property

    Public ReadOnly Property CloseCommand As ICommand

    Private Sub CloseMenu()
      _excelLinkContextualMenuService.Delete(_excelLinkContextualMenu)
    End Sub

    Public Property LinkToCopiedShapeCommand As ICommand
  End Class
End Namespace
