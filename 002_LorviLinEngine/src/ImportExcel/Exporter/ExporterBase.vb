' Exports Excel content, either a cell range or a chart, into a destination application, starting
' from either Excel or the destination app. Both shared entry points get an exporter from
' ExporterFactory and go through Export. Export hides the link-highlight and sizing-guide
' indicators in the sheet, reads the configured picture appearance, and runs the instance path
' inside a COM error handler. The Excel-side path asks to save the workbook, gets the target from
' the subclass, and builds the source from Excel's current selection. It then rejects cases it
' cannot handle and calls PerformExport and then TrackStats. A small WPF view model backs the
' dialog where the user picks text or image for a single-cell export.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.ImportExcel.Source
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.ToolsExcel.ApplicationState
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information

#End Region

Namespace ImportExcel.Exporter
    ''' <summary>
    ''' View model for the text/image choice dialog; HasUserValidated stays False unless
    ''' ExportCommand runs, so closing the window any other way reads as a cancel in
    ''' AskForTextExport.
    ''' </summary>
    Public Class TextExportSelectionViewModel
        Inherits Common.Wpf.NotifyPropertyChangedBase

        Private _textExportType As TextExportType
        ''' <summary>
        ''' Set to True only by ConfirmExport; it is a plain field, so changing it raises no
        ''' property notification.
        ''' </summary>
        Public HasUserValidated As Boolean
        Public Property TextExportType As TextExportType
            Get
                Return _textExportType
            End Get
            Set(value As TextExportType)
                ' An unchanged value returns early, so no redundant PropertyChanged event is
                ' raised.
                If value = _textExportType Then Return

                _textExportType = value
                NotifyPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Both subtitles are assigned once, in the constructor, through their backing fields, with
        ''' the export destination formatted into the message text.
        ''' </summary>
        Public ReadOnly Property TextOptionSubtitle As String
        Public ReadOnly Property ImageOptionSubtitle As String

        ''' <summary>
        ''' The command parameter must be the dialog Window itself: the flag is set before the
        ''' window closes, so it is already True when the modal call in AskForTextExport returns.
        ''' </summary>
        Public Property ExportCommand As Windows.Input.ICommand = New Tools.LorviLinTheme.Commands.ActionCommand(Sub(o) ConfirmExport(CType(o, Windows.Window)), True, "Confirm export")
        Public Sub New(exportDestination As ExportDestination)

            ' Text is the value returned if the user confirms without changing the choice.
            TextExportType = TextExportType.Text
            HasUserValidated = False
            _TextOptionSubtitle = String.Format(Messages.TextExportWindow.TextOptionSubtitle, exportDestination)
            _ImageOptionSubtitle = String.Format(Messages.TextExportWindow.ImageOptionSubtitle, exportDestination)
        End Sub
        Private Sub ConfirmExport(window As Windows.Window)
            HasUserValidated = True
            window.Close()
        End Sub
    End Class
    ''' <summary>
    ''' Subclasses supply the destination-specific parts: IsDestAppReady yields the target selection
    ''' or Nothing to abort, PerformExport writes the source into that target, and TrackStats
    ''' records the export afterwards.
    ''' </summary>
    Public MustInherit Class ExporterBase
        Private ReadOnly _excelApplication As MsExcel.Application
        Private ReadOnly _workbookSaveHelper As ExcelToolbox.Helpers.IWorkbookSaveHelper

#Region "Abstract methods"

        ''' <summary>
        ''' Returning Nothing makes ExportCalledFromExcel stop silently, before the Excel selection
        ''' is even read.
        ''' </summary>
        Public MustOverride Function IsDestAppReady() As IDestAppSelection
        Protected MustOverride Sub TrackStats(options As ExportOptions, importSource As IImportSource)
        Public MustOverride Sub PerformExport(source As IImportSource, destAppSelection As IDestAppSelection, pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance, isAdvancedExport As Boolean, options As ExportOptions)

#End Region

#Region "Shared members"

        ''' <summary>
        ''' Excel's active sheet is the one whose indicators are hidden; the exported object is read
        ''' later from the application's current selection.
        ''' </summary>
        Public Shared Sub ExportCalledFromExcel(destination As ExportDestination, parametersForExport As ParametersForExport, isAdvancedExport As Boolean, application As MsExcel.Application)
            Dim exporter = ExporterFactory.GetExporter(application, destination)
            Export(application.ActiveSheet, Sub(pictureAppearance) exporter.ExportCalledFromExcel(pictureAppearance, isAdvancedExport, parametersForExport))
        End Sub

        ''' <summary>
        ''' The source is already known here, so its sheet is looked up by name in its own workbook;
        ''' no save prompt, selection parsing or compatibility check runs on this path.
        ''' </summary>
        Public Shared Sub ExportCalledFromDestinationApp(destination As ExportDestination, options As ExportOptions,
                                   isAdvancedExport As Boolean,
                                   destAppSelection As IDestAppSelection,
                                   importedSource As IImportSource)
            Dim exporter = ExporterFactory.GetExporter(importedSource.Application, destination)
            Dim sourceWb = importedSource.Wb
            Dim sourceWorksheet = sourceWb.GetSheetByName(importedSource.SheetName)
            Export(sourceWorksheet, Sub(pictureAppearance) exporter.ExportCalledFromDestinationApp(pictureAppearance, isAdvancedExport, options, destAppSelection, importedSource))
        End Sub

        ''' <summary>
        ''' Both indicators are hidden before the picture appearance is read and before the action
        ''' runs.
        ''' </summary>
        Private Shared Sub Export(sheet As Object, exportAction As Action(Of MsExcel.XlPictureAppearance))
            Dim wasLinksHighlighted As Boolean = ExcelIndicatorHandler(Of ImportExcel.HighlightLinks.LinksHilighterFactory).TryHideInSheet(sheet)
            Dim isSizingGuideVisible As Boolean = ExcelIndicatorHandler(Of ImportExcel.SizingGuide.SizingGuideFactory).TryHideInSheet(sheet)

            Dim pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance = Config.AccountSettings.EffectiveSettings.EffectiveSettingsExtensions.GetExportPictureAppearance(Config.AccountSettings.EffectiveSettings.EffectiveSettings.Instance)

            ' Only COMException is caught. A range-too-large error shows a warning and is
            ' swallowed, any other COM error is rethrown, and non-COM exceptions propagate
            ' untouched.
            Try
                exportAction.Invoke(pictureAppearance)
            Catch ex As COMException
                If HandleRangeTooLargeException(ex) Then
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The result means "rethrow": it is False only after the too-large warning has been shown
        ''' to the user.
        ''' </summary>
        Private Shared Function HandleRangeTooLargeException(ex As COMException) As Boolean
            If IsRangeTooLargeException(ex) Then
                UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.RangeIsTooLarge, vbMsgBoxSetForeground + vbExclamation, Messages.Instance.Common.TitleWarning)
                Return False
            End If
            Return True
        End Function
#End Region

#Region "Export initiated from excel"

        Public Sub New(excelApplication As MsExcel.Application, workbookSaveHelper As ExcelToolbox.Helpers.IWorkbookSaveHelper)
            _excelApplication = excelApplication
            _workbookSaveHelper = workbookSaveHelper
        End Sub

        Public Sub ExportCalledFromExcel(pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance, isAdvancedExport As Boolean, parametersForExport As ParametersForExport)
            Common.Logging.Log.Info("Starting Export with option ResizeBeforeExport set to " & parametersForExport.Options.ResizeBeforeExport.ToString())
            ' If the user declines the save prompt, the export is abandoned before the destination
            ' app is queried.
            If Not _workbookSaveHelper.AskUserToSaveIfNeeded(_excelApplication.ActiveWorkbook, Messages.Instance.Excel.LinkContextualMenu.SaveMessageBoxTitle, Messages.Instance.Excel.LinkContextualMenu.SaveMessageBoxBody, Messages.Instance.Common.SaveAndCreate) Then Return

            Dim destSelection As IDestAppSelection = IsDestAppReady()
            If destSelection Is Nothing Then
                Return
            End If

            Dim exportedSource = GetToBeExportedSource(destSelection, parametersForExport)
            If exportedSource Is Nothing Then Return

            ' The shared-workbook chart check comes first, so such a chart gets the
            ' shared-workbook message even if the target would also refuse images. Under tests the
            ' dialogs are skipped, but logging and the early return still happen.
            If (exportedSource.SourceInfo.ExportType = ExportTypes.Chart OrElse exportedSource.SourceInfo.ExportType = ExportTypes.ChartObject) AndAlso exportedSource.Wb.MultiUserEditing Then
                Common.Logging.Log.Info("Exporting canceled : sourceWb is shared")
                If Not Common.Config.EnvironmentDetector.IsRunningFromTests Then
                    UserDialog.ShowMsgBox(Messages.Instance.Excel.WbIsShared,
                                           vbMsgBoxSetForeground + vbExclamation, Messages.Instance.Common.TitleActionImpossible)
                End If
                Return
            ElseIf IsImageExport(exportedSource) AndAlso Not destSelection.IsCompatibleWithImageExport() Then
                Common.Logging.Log.Info("Exporting canceled : can't export image in header/footer")
                If Not Common.Config.EnvironmentDetector.IsRunningFromTests Then
                    UserDialog.ShowMsgBox(Messages.Instance.Word.SelectionIsHeaderOrFooter,
                                           vbMsgBoxSetForeground + vbExclamation, Messages.Instance.Common.TitleActionImpossible)
                End If
                Return
            End If

            ' PerformExport runs before TrackStats, so stats are recorded only when PerformExport
            ' returns without throwing.
            PerformExport(exportedSource, destSelection, pictureAppearance, isAdvancedExport, parametersForExport.Options)
            TrackStats(parametersForExport.Options, exportedSource)
        End Sub

        ''' <summary>
        ''' Decided solely from the source's ExportType; every other type counts as non-image.
        ''' </summary>
        Protected Shared Function IsImageExport(source As IImportSource) As Boolean
            Return source.SourceInfo.ExportType = ExportTypes.Chart OrElse source.SourceInfo.ExportType = ExportTypes.ChartObject OrElse source.SourceInfo.ExportType = ExportTypes.Range
        End Function

#End Region

#Region "Export initiated from destination app"

        ''' <summary>
        ''' Reached only through the shared ExportCalledFromDestinationApp, after Export has hidden
        ''' the indicators; it does the same final two steps as the Excel-side path.
        ''' </summary>
        Private Sub ExportCalledFromDestinationApp(pictureAppearance As Microsoft.Office.Interop.Excel.XlPictureAppearance, isAdvancedExport As Boolean, options As ExportOptions, destAppSelection As IDestAppSelection, source As IImportSource)
            Common.Logging.Log.Info("Starting Export with option ResizeBeforeExport set to " & options.ResizeBeforeExport.ToString())
            PerformExport(source, destAppSelection, pictureAppearance, isAdvancedExport, options)
            TrackStats(options, source)
        End Sub

#End Region

#Region "Advanced export utilites"

        Private Shared Function IsRangeTooLargeException(ex As COMException) As Boolean
            ' Matched only on the COM error code; any other code is treated as an unrelated
            ' failure and rethrown by Export.
            Return ex.ErrorCode = Convert.ToInt32(-2147352566)
        End Function

        ''' <summary>
        ''' Checks the live Excel selection without building a source. Non-exportable selection
        ''' types fail, ranges must be contiguous, and a single cell is refused with a message only
        ''' when forbidSingleCell is True, which is the default. Other exportable selections pass.
        ''' </summary>
        Friend Shared Function CanUseAdvancedExport(Optional forbidSingleCell As Boolean = True) As Boolean
            Dim E As MsExcel.Application = Engine.Excel.Application
            Dim SelType As ExcelSelectionType = GetSelectionType(E)
            If (Not ExcelHelper.IsExportableSelection(SelType)) Then Return False
            If SelType = ExcelSelectionType.SelTypeRange Then
                Dim range As Microsoft.Office.Interop.Excel.Range = CType(E.Selection, Microsoft.Office.Interop.Excel.Range)
                If Not ExcelHelper.CheckRangeContinuous(range) Then Return False
                If forbidSingleCell AndAlso range.IsSingleCell Then
                    UserDialog.ShowMsgBox(Messages.Instance.Excel.SingleCellExportUnavailable, vbMsgBoxSetForeground + vbExclamation, Messages.Instance.Common.TitleActionImpossible)
                    Return False
                End If
            End If
            Return True
        End Function
#End Region

#Region "Finding object to be exported"

        ''' <summary>
        ''' Selection type, then object, then sheet protection are checked in turn; each failure
        ''' returns Nothing, and the caller then stops the export.
        ''' </summary>
        Private Function GetToBeExportedSource(destSelection As IDestAppSelection, parametersForExport As ParametersForExport) As IImportSource
            Dim selectionType As ExcelSelectionType = GetSelectionType(_excelApplication)
            If Not ExcelHelper.IsExportableSelection(selectionType) Then
                Return Nothing
            End If

            Dim exportedSource = GetObjectToBeExported(selectionType, destSelection, parametersForExport)

            If exportedSource Is Nothing Then Return Nothing

            If Not exportedSource.ProtectionAllowsExport() Then
                InformationWindow.DisplayWarningWindow(Messages.Instance.ExcelWordPptLink.WrongExcelSelection.SourceShProtected, Messages.Instance.Common.TitleActionImpossible)
                Return Nothing
            End If

            ' The flag is the inverse of PreserveWidth: PreserveWidth True gives NoResizeOnUpdate
            ' False.
            exportedSource.SourceInfo.NoResizeOnUpdate = Not parametersForExport.Options.PreserveWidth
            Return exportedSource
        End Function

        Private Function GetObjectToBeExported(selectionType As ExcelSelectionType, destSelection As IDestAppSelection, settings As ParametersForExport) As IImportSource
            Select Case selectionType
                Case ExcelSelectionType.SelTypeRange
                    Return GetObjectToBeExportedRange(destSelection, settings)
                Case ExcelSelectionType.SelTypeChartContent
                    Return GetObjectToBeExportedChart()
                Case Else
                    UserDialog.ShowMessageBox(Messages.Instance.ExcelWordPptLink.SelectChartOrRange, Messages.Instance.Common.TitleActionImpossible, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Only a contiguous selection continues. The text dialog appears only when all three
        ''' conditions hold. Example: single cell A1, ResizeBeforeExport False and a text-compatible
        ''' target prompts the user. A multi-cell range skips the prompt and stays Image unless
        ''' ExportAsTable is set.
        ''' </summary>
        Private Function GetObjectToBeExportedRange(destSelection As IDestAppSelection, settings As ParametersForExport) As IImportSource
            Dim range As MsExcel.Range = CType(_excelApplication.Selection, MsExcel.Range)
            If Not ExcelHelper.CheckRangeContinuous(range) Then Return Nothing

            Dim exportTextAvailable As Boolean = Not settings.Options.ResizeBeforeExport AndAlso
                                                 destSelection.IsCompatibleWithTextExport() AndAlso
                                                 range.IsSingleCell

            Dim rangeTextType As TextExportType = TextExportType.Image
            If exportTextAvailable Then
                rangeTextType = AskForTextExport(destSelection.ExportDestination)
                If rangeTextType = TextExportType.Undefined Then
                    Return Nothing
                End If

                ' The target is checked again after the modal dialog, since it may have been
                ' deleted while the dialog was open.
                If destSelection.IsDeleted() Then
                    UserDialog.ShowMsgBox(Messages.Instance.ExcelWordPptLink.TargetDeleted, vbMsgBoxSetForeground + vbExclamation, Messages.Instance.Common.TitleActionImpossible)
                    Return Nothing
                End If
            End If

            ' ExportAsTable overrides whatever the user chose, including Text.
            If settings.ExportAsTable Then
                rangeTextType = TextExportType.Table
            End If

            ' Stays Nothing unless PreserveHiddenCells is set; otherwise it captures the state of
            ' the full range before the source is created.
            Dim fromOriginalSource As InitialRangeState = Nothing
            If settings.Options.PreserveHiddenCells Then
                fromOriginalSource = InitialRangeState.FromFullRange(range, _excelApplication)
            End If
            Return ImportExcel.Source.ImportSource.GetRangeSource(range, rangeTextType, Nothing, fromOriginalSource)
        End Function

        Private Shared Function AskForTextExport(exportDestination As ExportDestination) As TextExportType

            ' Pending events are pumped before the modal dialog opens; the null-conditional call
            ' skips this when Engine.Excel is Nothing.
            DirectCast(Engine.Excel, IEngine)?.DoEvents(True)

            Dim viewModel As New TextExportSelectionViewModel(exportDestination)
            Dim selectTextWindow As New TextExportSelection(viewModel)
            ' Shown with no owner window; the call blocks until the dialog closes.
            selectTextWindow.SaferShowDialogWithOwner(Nothing)

            ' Undefined is the cancel signal that GetObjectToBeExportedRange checks for.
            Return If(viewModel.HasUserValidated, viewModel.TextExportType, TextExportType.Undefined)
        End Function

        Private Function GetObjectToBeExportedChart() As IImportSource
            Dim actChart = _excelApplication.ActiveChart

            ' Embedded charts that belong to a shape group are rejected. For a chart on a chart
            ' sheet, AndAlso short-circuits, so its parent is never cast to ChartObject.
            If Not IsChartInAChartSheet(actChart) AndAlso Tools.ToolsExcel.IsPartOfShapeGroup(CType(actChart.Parent, MsExcel.ChartObject)) Then
                Common.Logging.Log.Info("Export : canceled because source chart is member of a group")
                UserDialog.ShowMessageBox(Messages.Instance.ExcelWordPptLink.SelectUngroupedChartOrRange,
                                  Messages.Instance.Common.TitleActionImpossible,
                                  MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return Nothing
            End If

            Return ImportSource.GetChartSource(actChart, Nothing)

        End Function

        ''' <summary>
        ''' A chart on a chart sheet has a parent that is not a ChartObject, so TryCast gives
        ''' Nothing and the result is True.
        ''' </summary>
        Private Shared Function IsChartInAChartSheet(actChart As MsExcel.Chart) As Boolean
            Dim chartObj As MsExcel.ChartObject = TryCast(actChart.Parent, MsExcel.ChartObject)
            Return chartObj Is Nothing
        End Function


#End Region
    End Class
End Namespace
