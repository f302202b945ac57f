' Opens or closes the Excel-link contextual menu in response to paste and selection events. A
' newly pasted element, or a reselection of the last pasted one, opens the menu through
' ExcelLinkContextualMenuService. This happens only while the clipboard holds data that can be
' imported from Excel. Selecting text or any clipboard change closes the menu. Bind must run
' before events can reach Process.
Imports LorviLin.Common.Event
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Word.ContextualMenu.Event
  Public Class ExcelLinkContextualMenuEventProcessor
    Implements IEventProcessor

    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _excelLinkContextualMenuService As ExcelLinkContextualMenuService
    Private ReadOnly _notifyClipboardChanged As ClipboardAPI.INotifyClipboardChanged
    Private ReadOnly _excelClipboardReader As ClipboardAPI.IExcelClipboardReader

    Public Sub New(eventDispatcher As IEventDispatcher, excelLinkContextualMenuService As ExcelLinkContextualMenuService,
                   notifyClipboardChanged As ClipboardAPI.INotifyClipboardChanged,
                   excelClipboardReader As ClipboardAPI.IExcelClipboardReader)
      _eventDispatcher = eventDispatcher
      _excelLinkContextualMenuService = excelLinkContextualMenuService
      _notifyClipboardChanged = notifyClipboardChanged
      _excelClipboardReader = excelClipboardReader
    End Sub

    Public Sub Bind() Implements IEventProcessor.Initialize
      _eventDispatcher.Subscribe(Of LastPastedInlineElementSelected)(Me)
      _eventDispatcher.Subscribe(Of InlineElementPasted)(Me)
      _eventDispatcher.Subscribe(Of TextSelected)(Me)
      ' Clipboard changes come straight from the clipboard notifier rather than through the
      ' dispatcher.
      AddHandler _notifyClipboardChanged.ClipboardChanged, AddressOf CloseContextualMenu
    End Sub

    Public Sub Process(e As IEvent) Implements IEventProcessor.Process
      Select Case e.GetType()

        Case GetType(InlineElementPasted)
          Dim inlineShapePasted = CType(e, InlineElementPasted)
          OpenContextualMenuIfPastedElementIsFromExcel(inlineShapePasted.PastedInlineElement)

        Case GetType(LastPastedInlineElementSelected)
          Dim inlineShapeSelectionContextChanged = CType(e, LastPastedInlineElementSelected)
          OpenContextualMenuIfPastedElementIsFromExcel(inlineShapeSelectionContextChanged.PastedInlineElement)

        Case GetType(TextSelected)
          CloseContextualMenu()

        ' Only the three subscribed types are expected; anything else raises ArgumentException.
        Case Else
          Throw New ArgumentException("e")
      End Select
    End Sub

    Private Sub CloseContextualMenu()
      _excelLinkContextualMenuService.CloseContextualMenu()
    End Sub

    Private Sub OpenContextualMenuIfPastedElementIsFromExcel(pastedElement As PastedShapeWrapper.IPastedInlineElement)
      ' Without importable Excel data on the clipboard there is nothing to link, so no menu is
      ' shown.
      If Not _excelClipboardReader.ContainsImportableDataFromExcel() Then
        Return
      End If

      Try
        _excelLinkContextualMenuService.OpenContextualMenu(pastedElement)
      Catch ex As Exception
        Log.Warning("Cannot open context menu", ex)
      End Try
    End Sub
  End Class
End Namespace
