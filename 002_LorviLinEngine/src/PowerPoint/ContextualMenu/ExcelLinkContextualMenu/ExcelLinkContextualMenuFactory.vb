' Creates the Excel link menu and carries out the linking it offers. BeforePasteEvent stores the
' selection as it was before the paste. CanCreateContextualMenu then requires a normal or slide
' view, that stored context, and exactly one selected shape. Create captures the post-paste shape
' and text index and builds the view model and window. The view model's command calls
' LinkShapeToClipboardContent. That method reads the Excel element from the clipboard and builds
' an import source. It then undoes the paste and exports a linked element into the pre-paste
' destination. The stored pre-paste context must exist before Create or the link action runs,
' since both read it.
Imports Microsoft.Office.Interop
Imports LorviLin.Common.Event
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.PowerBiV2.Helpers
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.ImportableExcelElements
Imports LorviLin.Engine.PowerPoint.ContextualMenu.ExcelLinkContextualMenu.UndoPasteStrategy
Imports LorviLin.Engine.PowerPoint.UserEvents
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PowerPoint
Imports LorviLin.Engine.Tools.UI.UserPrompts
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports LorviLin.Engine.Tools.WindowsAPI.ClipboardAPI
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ContextualMenu.ExcelLinkContextualMenu
Public Class ExcelLinkContextualMenuFactory
    Implements IContextualMenuFactory

    Private ReadOnly _application As MsPowerPoint.Application
    ''' <summary>
    ''' WithEvents is required for the Handles clause on OnBeforePaste, and the same bearer is also
    ''' handed to each view model.
    ''' </summary>
    Private WithEvents _userPasteEventBearer As IUserPasteEventBearer
    Private ReadOnly _excelClipboardReader As IExcelClipboardReader
    Private ReadOnly _notifyClipboardChanged As INotifyClipboardChanged
    Private ReadOnly _eventDispatcher As IEventDispatcher
    Private ReadOnly _userPromptService As IUserPromptService
    ''' <summary>
    ''' OnBeforePaste writes this on every paste; CanCreateContextualMenu and
    ''' LinkShapeToClipboardContent read the latest stored value.
    ''' </summary>
    Private ReadOnly _selectionContextBeforePasteStorer As SelectionContextBeforePasteStorer

    Public Sub New(application As MsPowerPoint.Application,
                   excelClipboardReader As IExcelClipboardReader,
                   selectionContextBeforePasteStorer As SelectionContextBeforePasteStorer,
                   userPasteEventBearer As IUserPasteEventBearer,
                   notifyClipboardChanged As INotifyClipboardChanged,
                   eventDispatcher As IEventDispatcher,
                   userPromptService As IUserPromptService)
        _application = application
        _excelClipboardReader = excelClipboardReader
        _selectionContextBeforePasteStorer = selectionContextBeforePasteStorer
        _userPasteEventBearer = userPasteEventBearer
        _notifyClipboardChanged = notifyClipboardChanged
        _eventDispatcher = eventDispatcher
        _userPromptService = userPromptService
    End Sub

    Private Sub OnBeforePaste(selection As MsPowerPoint.Selection) Handles _userPasteEventBearer.BeforePasteEvent
        _selectionContextBeforePasteStorer.Store(selection)
    End Sub

    Public Function CanCreateContextualMenu(selection As MsPowerPoint.Selection) As Boolean _
        Implements IContextualMenuFactory.CanCreateContextualMenu
        Dim isSlideView As Boolean = selection.Application.ActiveWindow.ActualViewType().IsNormalOrSlideViewType()
        ' A missing pre-paste context means no paste was observed, so no menu is offered.
        Return isSlideView AndAlso
               _selectionContextBeforePasteStorer.SelectionContextBeforePaste IsNot Nothing AndAlso
               selection.SaferShapes().Count = 1
    End Function

    Public Function Create(selection As MsPowerPoint.Selection) As IContextualMenu _
        Implements IContextualMenuFactory.Create
        Dim excelContextualMenuViewModel As ExcelLinkContextualMenuViewModel = GetExcelContextualMenuViewModel(selection)
        Dim menuWindow = New ExcelLinkContextualMenuWindow(excelContextualMenuViewModel)

        Return New ExcelLinkContextualMenu(_application, selection, menuWindow, _eventDispatcher)
    End Function

    Private Function GetExcelContextualMenuViewModel(selection As MsPowerPoint.Selection) _
        As ExcelLinkContextualMenuViewModel
        Dim targetShape As MsPowerPoint.Shape = selection.SaferShapes().Single()
        ' The target shape and text index are captured when the menu is created, so the command
        ' later works from the post-paste state as it was at that moment.
        Dim indexTextRange As Integer = selection.TryGetIndex()
        Dim contextAfterPaste As SelectionContextAfterPaste =
                New SelectionContextAfterPaste(targetShape, indexTextRange)

        Return New ExcelLinkContextualMenuViewModel(contextAfterPaste,
                                                    _userPasteEventBearer,
                                                    selection,
                                                    _notifyClipboardChanged,
                                                    New LinkPastedShapeToExcelCommand(_excelClipboardReader,
                                                                                       _userPromptService,
                                                                                       Sub()
                                                                                           ' The lambda captures this same contextAfterPaste
                                                                                           ' and selection, so the link action and the view
                                                                                           ' model share one post-paste context.
                                                                                           LinkShapeToClipboardContent(contextAfterPaste, selection)
                                                                                       End Sub))
    End Function

    Private Sub LinkShapeToClipboardContent(contextAfterPaste As SelectionContextAfterPaste,
                                            selection As MsPowerPoint.Selection)
        Try
            Dim excelImportableElement As IImportableExcelElement = _excelClipboardReader.GetExcelImportableElement()
            ' The destination comes from the pre-paste context, not from the shape the paste
            ' produced.
            Dim destinationShape As MsPowerPoint.Shape = _selectionContextBeforePasteStorer.SelectionContextBeforePaste.DestinationShape
            Dim selectionWrapper = New PptSelectionWrapper(_application.GetActiveSlide(),
                                                           destinationShape,
                                                           _selectionContextBeforePasteStorer.SelectionContextBeforePaste.DestinationShapeSnapshot,
                                                           selection)
            ' One options instance is passed both to GetImportSource and to the export, so both
            ' see the same user settings.
            Dim options = New ExportOptions(False,
                                            UserSettings.Instance.PreserveCellsVisibility,
                                            UserSettings.Instance.PreserveWidth)
            ' GetImportSource can raise MissingImportSourceException; the Catch below turns it
            ' into an ErrorMessageException.
            Dim source As IImportSource = excelImportableElement.GetImportSource(selectionWrapper, options)

            ' This check runs before the undo, so returning here leaves the pasted content in
            ' place.
            If Not source.ProtectionAllowsExport() Then
                InformationWindow.DisplayWarningWindow(
                    Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceShProtected,
                    Messages.Instance.Common.TitleActionImpossible)
                Return
            End If

            Dim pasteStrategy = UndoPasteStrategyFactory.GetStrategy(excelImportableElement,
                                                                     _selectionContextBeforePasteStorer.SelectionContextBeforePaste,
                                                                     contextAfterPaste)
            ' The paste is undone before exporting, so the linked element replaces the plain
            ' pasted copy. The strategy is chosen from the element and both selection contexts.
            pasteStrategy.UndoPaste()
            ExporterBase.ExportCalledFromDestinationApp(ExportDestination.Powerpoint,
                                                        options,
                                                        False,
                                                        selectionWrapper,
                                                        source)

            ' The type comparison is exact, so only a source whose runtime type is CellSource
            ' counts as a text link, and every other source is tracked as an image link.
            If source.GetType() Is GetType(CellSource) Then
                StatsTracker.TrackSingleAction(LorviLinActions.PPTCreateXLTextLinkContextMenu)
            Else
                StatsTracker.TrackSingleAction(LorviLinActions.PPTCreateXLImageLinkContextMenu)
            End If

        Catch ex As MissingImportSourceException
            ' The clipboard element could not yield a source, so a user-facing error message is
            ' raised instead.
            Throw New ErrorMessageException(Messages.Instance.ContextualMenu.ErrorSelectionSource)
        Finally
            ' The Finally runs after success, after the early return and after an exception alike.
            Com.GarbageCollect()
        End Try
    End Sub
End Class
End Namespace
