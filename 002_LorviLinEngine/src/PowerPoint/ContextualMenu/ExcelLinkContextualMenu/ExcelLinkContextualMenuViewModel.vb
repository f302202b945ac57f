' Backs the Excel link contextual menu shown after a paste. The constructor builds the close and
' link commands and subscribes to PowerPoint application, paste and clipboard events, and those
' events lead to CloseMenu, which sets ShouldBeClosed and detaches every handler. Handlers are
' attached once and removed on the first close, so an instance serves one menu.
Imports System
Imports System.Windows.Input
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
Imports LorviLin.Engine.PowerPoint.UserEvents
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Partial Public Class ExcelLinkContextualMenuViewModel
    Inherits NotifyPropertyChangedBase

    Private ReadOnly _application As Application
    Private ReadOnly _userPasteEventBearer As IUserPasteEventBearer
    Private ReadOnly _notifyClipboardChanged As INotifyClipboardChanged
    Private _shouldBeClosed As Boolean = False
    Private ReadOnly _selectionContextAfterPaste As ISelectionContextAfterPaste
    Private ReadOnly _linkPastedShapeCommand As LinkPastedShapeToExcelCommand

    Public Sub New(selectionContextAfterPaste As ISelectionContextAfterPaste,
                   userPasteEventBearer As IUserPasteEventBearer,
                   selection As Selection,
                   notifyClipboardChanged As INotifyClipboardChanged,
                   linkPastedShapeCommand As LinkPastedShapeToExcelCommand)
        _selectionContextAfterPaste = selectionContextAfterPaste
        ' The handlers hook the application that owns the given selection.
        _application = selection.Application
        _userPasteEventBearer = userPasteEventBearer
        _notifyClipboardChanged = notifyClipboardChanged
        _linkPastedShapeCommand = linkPastedShapeCommand
        _CloseCommand = New ActionCommand(AddressOf CloseMenu, True, "Excel Link Contextual Menu - Close")
        ' Built from CloseCommand through FollowedBy with the link command, so choosing the link
        ' also passes through the close path.
        LinkToCopiedShapeCommand = CloseCommand.FollowedBy(_linkPastedShapeCommand)
        AddHandlers()
    End Sub

    ''' <summary>
    ''' These overloads exist to match each event's delegate signature; VB picks one per AddressOf,
    ''' and all of them end in the parameterless CloseMenu.
    ''' </summary>
    Private Sub CloseMenu(slideRange As SlideRange)
        CloseMenu()
    End Sub

    Private Sub CloseMenuOnSelectionChange(selection As Selection)
        ' Closes once the user is editing text or the recorded pasted shape is no longer
        ' accessible; both may hold, which just repeats the close.
        If selection.Type = PpSelectionType.ppSelectionText Then
            CloseMenu()
        End If
        If Not _selectionContextAfterPaste.PastedShape.IsAccessible() Then
            CloseMenu()
        End If
    End Sub

    Private Sub CloseMenu(selection As Selection)
        CloseMenu()
    End Sub

    Private Sub CloseMenu(pres As Presentation, ByRef cancel As Boolean)
        CloseMenu()
    End Sub

    Private Sub CloseMenu(window As SlideShowWindow)
        CloseMenu()
    End Sub

    ''' <summary>
    ''' The flag is set before detaching, and every later call sets it again.
    ''' </summary>
    Private Sub CloseMenu()
        ShouldBeClosed = True
        RemoveHandlers()
    End Sub

    Public Property ShouldBeClosed As Boolean
        Get
            Return _shouldBeClosed
        End Get
        Set(value As Boolean)
            ' Notifies on every assignment, even when the value does not change.
            _shouldBeClosed = value
            NotifyPropertiesChanged(NameOf(ShouldBeClosed))
        End Set
    End Property

    Public ReadOnly Property MenuMessage As String
        Get
            Return Messages.Instance.Excel.LinkContextualMenu.LinkToExcel
        End Get
    End Property

    Public Property LinkToCopiedShapeCommand As ICommand

    Public ReadOnly Property CloseCommand As ICommand
    ''' <summary>
    ''' The menu closes on a change of slide or of selection, before a presentation closes, when a
    ''' slide show begins, on a new paste and when the clipboard changes.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler _application.SlideSelectionChanged, AddressOf CloseMenu
        AddHandler _application.WindowSelectionChange, AddressOf CloseMenuOnSelectionChange
        AddHandler _application.PresentationBeforeClose, AddressOf CloseMenu
        AddHandler _application.SlideShowBegin, AddressOf CloseMenu
        AddHandler _userPasteEventBearer.BeforePasteEvent, AddressOf CloseMenu
        AddHandler _notifyClipboardChanged.ClipboardChanged, AddressOf CloseMenu
    End Sub

    ''' <summary>
    ''' Mirrors AddHandlers entry by entry; each AddressOf must resolve to the same overload as when
    ''' attached, or that handler stays subscribed.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler _application.SlideSelectionChanged, AddressOf CloseMenu
        RemoveHandler _application.WindowSelectionChange, AddressOf CloseMenuOnSelectionChange
        RemoveHandler _application.PresentationBeforeClose, AddressOf CloseMenu
        RemoveHandler _application.SlideShowBegin, AddressOf CloseMenu
        RemoveHandler _userPasteEventBearer.BeforePasteEvent, AddressOf CloseMenu
        RemoveHandler _notifyClipboardChanged.ClipboardChanged, AddressOf CloseMenu
    End Sub
End Class
End Namespace
