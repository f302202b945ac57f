' Shows the Excel-link contextual menu window whenever the service creates a menu, and carries out
' the link when the user chooses it. Each created menu gets a view model whose link command calls
' LinkShapeToClipboardContent for that menu. It also gets a window that is placed next to the
' pasted element each time the window is activated. Linking replaces the pasted element with
' content exported from the Excel data on the clipboard, at the selection that was active before
' the paste. Init must be called for menus to appear.
Imports Microsoft.Office.Interop.Word
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.PowerPoint.ContextualMenu
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Engine.Tools.WindowsAPI
Imports LorviLin.Engine.Word.ContextualMenu.Event
Imports LorviLin.Engine.Word.ContextualMenu.UI


Namespace Word.ContextualMenu.ExcelLink
  Public Class ExcelLinkContextualMenuDisplayer

    Private ReadOnly _application As Application
    Private ReadOnly _excelLinkContextualMenuService As ExcelLinkContextualMenuService
    Private ReadOnly _excelClipboardReader As ClipboardAPI.IExcelClipboardReader
    Private ReadOnly _userPromptService As IUserPromptService

    Public Sub New(application As Application, excelLinkContextualMenuService As ExcelLinkContextualMenuService,
                   excelClipboardReader As ClipboardAPI.IExcelClipboardReader, userPromptService As IUserPromptService)
      _application = application
      _excelLinkContextualMenuService = excelLinkContextualMenuService
      _excelClipboardReader = excelClipboardReader
      _userPromptService = userPromptService
    End Sub

    Public Sub Init()
      ' Without this handler, menus created by the service are tracked but never shown.
      AddHandler _excelLinkContextualMenuService.Created, AddressOf DisplayContextualMenuIfVisible
    End Sub

    Private Sub DisplayContextualMenuIfVisible(excelLinkContextualMenu As ExcelLinkContextualMenu)
      Dim excelLinkContextualMenuViewModel =
          New ExcelLinkContextualMenuViewModel(excelLinkContextualMenu, _excelLinkContextualMenuService, _
              New PowerPoint.ContextualMenu.ExcelLinkContextualMenu.LinkPastedShapeToExcelCommand(_excelClipboardReader, _userPromptService,
                  Sub() LinkShapeToClipboardContent(excelLinkContextualMenu)))

      Dim excelLinkContextualMenuWindow As New ExcelLinkContextualMenuWindow(excelLinkContextualMenuViewModel)
      ' Positioning reads ActualWidth, which WPF fills in only after layout, so it is done on
      ' activation and repeated on every activation.
      AddHandler excelLinkContextualMenuWindow.Activated, Sub() SetWindowPosition(excelLinkContextualMenu, excelLinkContextualMenuWindow)

      excelLinkContextualMenuWindow.Show()
    End Sub

    Private Sub LinkShapeToClipboardContent(excelLinkContextualMenu As ExcelLinkContextualMenu)
      Try
        Dim importableExcelElement As PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements.IImportableExcelElement = _excelClipboardReader.GetExcelImportableElement()
        Dim pastedWordInlineShape As PastedShapeWrapper.IPastedInlineElement = excelLinkContextualMenu.PastedElement

        ' Puts the selection back where it was before the paste so the export lands there; when no
        ' context was recorded, the current selection is used.
        excelLinkContextualMenu.PastedElement.GetSelectionContext()?.Restore()

        Dim officeDestSelection As New WordSelectionWrapper(_application.Selection)
        Dim importOptions As New ExportOptions(False, UserSettings.Instance.PreserveCellsVisibility,
                                                               UserSettings.Instance.PreserveWidth)
        Dim importSource As IImportSource = importableExcelElement.GetImportSource(officeDestSelection, importOptions)
        ' A protected source stops here with a warning and leaves the pasted element in place.
        If Not importSource.ProtectionAllowsExport() Then
          InformationWindow.DisplayWarningWindow(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceShProtected, Messages.Instance.Common.TitleActionImpossible)
          Return
        End If

        ' The pasted element is deleted only after the source is known to be exportable, and is
        ' then replaced by the exported content.
        pastedWordInlineShape.Delete()
        ExporterBase.ExportCalledFromDestinationApp(ImportExcel.ExportDestination.Word, importOptions, False, officeDestSelection, importSource)
      Finally
        ' Runs the cross-app garbage collection on every exit path, including the early return and
        ' exceptions.
        CrossAppMarshaling.GarbageCollection.GarbageCollect()
      End Try
    End Sub

    Private Sub SetWindowPosition(contextualMenu As ExcelLinkContextualMenu, excelLinkContextualMenuWindow As ExcelLinkContextualMenuWindow)
      Dim left As Int32
      Dim top As Int32
      Dim width As Int32
      Dim height As Int32

      _application.ActiveWindow.GetPoint(left, top, width, height, contextualMenu.PastedElement.GetRange())

      ' Aligns the window's right edge with the element's right edge, converted by the X scaling,
      ' then shifts it 15 units right. For example, left 300, width 200 and XScaling 1.25 give
      ' 400; a 120-wide window lands at 400 - 120 + 15 = 295.
      excelLinkContextualMenuWindow.Left = ((left + width) / WindowPosition.XScaling) - excelLinkContextualMenuWindow.ActualWidth + 15
      ' Places the window's bottom at the element's scaled top, so the menu sits just above the
      ' pasted element.
      excelLinkContextualMenuWindow.Top = (top / WindowPosition.YScaling) - excelLinkContextualMenuWindow.Height
    End Sub
  End Class
End Namespace
