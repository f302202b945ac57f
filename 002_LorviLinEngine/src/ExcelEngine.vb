Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.Excel.Commands
Imports LorviLin.Engine.Excel.ExplorerPane
Imports LorviLin.Engine.Excel.MiseEnPage.ThemeManager
Imports LorviLin.Engine.Excel.Modeling.Clean
Imports LorviLin.Engine.Excel.Modeling.Clean.Action
Imports LorviLin.Engine.Excel.Modeling.Clean.Data
Imports LorviLin.Engine.Excel.Modeling.Clean.ViewModels
Imports LorviLin.Engine.Excel.Modeling.Clean.Views
Imports LorviLin.Engine.Excel.Tools
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.ExcelToolbox.Charts.Waterfall
Imports LorviLin.Engine.ExcelToolbox.CopyPaste
Imports LorviLin.Engine.ExcelToolbox.CopyPaste.Format
Imports LorviLin.Engine.ExcelToolbox.CopyPaste.Formulas
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ExcelToolbox.IntegratorTools
Imports LorviLin.Engine.ExcelToolbox.IntegratorTools.SampleDocument
Imports LorviLin.Engine.ExcelToolbox.IntegratorTools.SmartPainter
Imports LorviLin.Engine.ExcelToolbox.Modeling.Autocolor
Imports LorviLin.Engine.ExcelToolbox.Modeling.FastFill
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare
Imports LorviLin.Engine.ExcelToolbox.Modeling.SmartTrack
Imports LorviLin.Engine.ExcelToolbox.Modeling.Toc
Imports LorviLin.Engine.ExcelToolbox.Operation
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.ImportExcel.AdvancedExport
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.ImportExcel.GoToLastExport
Imports LorviLin.Engine.ImportExcel.HighlightLinks
Imports LorviLin.Engine.ImportExcel.SizingGuide
Imports LorviLin.Engine.LibraryV2.UI.Pane
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows
Imports LorviLin.Engine.Tools.MailToolbox
Imports LorviLin.Engine.Tools.NinjectHelpers
Imports LorviLin.Engine.Tools.OfficeWrapper.OfficeApplication
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Stats.Tracking

''' <summary>
''' The Excel engine: each job runs through InvokeWithEngine (ExcelEngineStateManager keeps Excel's
''' state and the undo entry, ExcelEngineCheckList checks the workbook and the selection) and calls
''' the feature class that does it. It becomes Engine.Excel and Engine.Instance.
''' </summary>
Public Class ExcelEngine
    Inherits Engine
    Implements IExcelEngine

    Public Property Application As MsExcel.Application Implements IExcelEngine.Application
    Public ReadOnly Property CommandInvoker As ILorviLinCommandInvoker Implements IExcelEngine.CommandInvoker
    Public Overrides ReadOnly Property FriendlyName As String = "Excel"

    Public Overrides ReadOnly Property CommandBars As CommandBars
        Get
            Return Application.CommandBars
        End Get
    End Property

    Public Overrides ReadOnly Property ActiveWindow As Object
        Get
            Return Application.ActiveWindow
        End Get
    End Property

    Public Sub New(application As MsExcel.Application, customTaskPanes As CustomTaskPaneCollection)
        MyBase.New(customTaskPanes, New ExcelEngineStateManager())
        Me.Application = application
        _CommandInvoker = New LorviLinCommandInvoker(application)
        Engine.Excel = Me
    End Sub

    Protected Overrides Function GetMainWindowHandle() As Integer
        Return Application.Hwnd
    End Function

    ''' <summary>The workbook checks every job makes; lookForRange asks for a selected range too.</summary>
    Private Shared Function WorkbookChecks(Optional lookForRange As Boolean = False) As ExcelEngineCheckList
        Return New ExcelEngineCheckList(True, lookForRange)
    End Function

    Private ReadOnly Property SelectedRange As Range
        Get
            Return TryCast(Application.Selection, Range)
        End Get
    End Property

    ''' <summary>A job whose feature this build of the add-in does not hold: the user is told so.</summary>
    Private Sub NotInThisBuild(featureName As String)
        InvokeWithEngine(Sub() Throw New NotSupportedException($"{featureName} is not part of this build of the add-in."), featureName:=featureName)
    End Sub

#Region "Workbook"

    Public Sub AnonymizeWorkbook() Implements IExcelEngine.AnonymizeWorkbook
        NotInThisBuild("Anonymize workbook")
    End Sub

    ''' <summary>Puts the active style's default font on every cell, chart and the Normal style.</summary>
    Public Sub ApplyFontNameInWorkbook() Implements IExcelEngine.ApplyFontNameInWorkbook
        InvokeWithEngine(Sub() FontReplacer.ReplaceFont(StyleLibrary.GetInstance().ActiveStyle.FontDefaut), WorkbookChecks(), featureName:="ApplyFontNameInWorkbook")
    End Sub

    Public Sub Autocolor(color As Boolean) Implements IExcelEngine.Autocolor
        InvokeWithEngine(Sub()
                             If color Then
                                 ExcelToolbox.Modeling.Autocolor.Autocolor.GetInstance().Color(SelectedRange)
                             Else
                                 ExcelToolbox.Modeling.Autocolor.Autocolor.GetInstance().Uncolor(SelectedRange, True)
                             End If
                         End Sub, WorkbookChecks(True), featureName:="Autocolor")
    End Sub

    Public Sub CopyChartColor() Implements IExcelEngine.CopyChartColor
        InvokeWithEngine(AddressOf ChartColorCopyPaster.Copy, featureName:="CopyChartColor")
    End Sub

    Public Sub PasteChartColor() Implements IExcelEngine.PasteChartColor
        InvokeWithEngine(AddressOf ChartColorCopyPaster.Paste, WorkbookChecks(), featureName:="PasteChartColor")
    End Sub

    Public Sub CreateSampleDocument() Implements IExcelEngine.CreateSampleDocument
        InvokeWithEngine(Sub() Call New SampleDocumentWindow(New SampleDocumentViewModel(New LocalPathBrowser())).SaferShowDialogWithOwner(), featureName:="CreateSampleDocument")
    End Sub

    Public Sub DisplayChangeColorInWorkbook() Implements IExcelEngine.DisplayChangeColorInWorkbook
        InvokeWithEngine(Sub() Call New ExcelColorReplacer().LaunchReplace(), featureName:="DisplayChangeColorInWorkbook")
    End Sub

    Public Sub DisplayCleanForm() Implements IExcelEngine.DisplayCleanForm
        InvokeWithEngine(Sub() Call New CleanWindow(New CleanWindowViewModel()).SaferShowDialogWithOwner(), WorkbookChecks(), featureName:="Clean")
    End Sub

    Public Sub DisplayPrepareForm() Implements IExcelEngine.DisplayPrepareForm
        InvokeWithEngine(Sub() PrepareForm.GetInstance().Show(), WorkbookChecks(), featureName:="Prepare")
    End Sub

    Public Sub DisplaySmartPainter() Implements IExcelEngine.DisplaySmartPainter
        InvokeWithEngine(Sub() SmartPainterForm.GetInstance().Show(), WorkbookChecks(), featureName:="SmartPainter")
    End Sub

    Public Sub FocusSmartTrackPane() Implements IExcelEngine.FocusSmartTrackPane
        SmartTrackHostForm.ForceTreeViewFocus()
    End Sub

    ''' <summary>Writes, at the selection, a link to each other visible sheet, once the workbook has a file.</summary>
    Public Sub InsertToc(actionName As String, workbookSaveHelper As WorkbookSaveHelper) Implements IExcelEngine.InsertToc
        InvokeWithEngine(Sub()
                             If Not workbookSaveHelper.AskUserToSaveIfNeeded(Application.ActiveWorkbook, Messages.Instance.Excel.Modeling.Toc.WorkbookMustBeSavedToInsertTocTitle, Messages.Instance.Excel.Modeling.Toc.WorkbookMustBeSavedToInsertTocBody, Messages.Instance.Common.Save) Then Return
                             TocInsertor.TryCreateInsertor(SelectedRange, UserSettings.Instance.SheetHeadingCellReference).Insert()
                         End Sub, WorkbookChecks(True), featureName:=actionName)
    End Sub

    Public Sub LaunchChartLabelDesigner() Implements IExcelEngine.LaunchChartLabelDesigner
        NotInThisBuild("Chart label designer")
    End Sub

    Public Sub LockWorkbook() Implements IExcelEngine.LockWorkbook
        InvokeWithEngine(AddressOf LockerUnlocker.Lock, WorkbookChecks(), featureName:="LockWorkbook")
    End Sub

    Public Sub UnlockWorkbook() Implements IExcelEngine.UnlockWorkbook
        InvokeWithEngine(AddressOf LockerUnlocker.Unlock, WorkbookChecks(), featureName:="UnlockWorkbook")
    End Sub

#End Region

#Region "Panes"

    Public Sub ToggleSmartTrack(precedentMode As Boolean, auditLastCell As Boolean) Implements IExcelEngine.ToggleSmartTrack
        InvokeWithEngine(Sub() SmartTrackHostForm.TogglePanes(precedentMode, auditLastCell, TaskPanes), WorkbookChecks(True), featureName:="SmartTrack")
    End Sub

    Public Function ShowExplorerPane() As CustomTaskPaneCollectionWrapper Implements IExcelEngine.ShowExplorerPane
        Dim pane As CustomTaskPaneCollectionWrapper = Nothing
        InvokeWithEngine(Sub() pane = ExplorerPaneHostForm.ShowPane(New ExcelApplication(Application), TaskPanes), featureName:="ExplorerPane")
        Return pane
    End Function

    Public Overrides Function DisplayLibraryV2(settingsViewModelFactory As PowerPoint.Templates.UI.SettingsViewModelFactory) As CustomTaskPaneCollectionWrapper
        Dim pane As CustomTaskPaneCollectionWrapper = Nothing
        InvokeWithEngine(Sub() pane = LibraryV2PaneHostForm.ShowPane(New ExcelApplication(Application), TaskPanes, settingsViewModelFactory, LorviLinActions.XLSDisplayLibrary), featureName:="Shape Library")
        Return pane
    End Function

    Public Sub TryToForSmartTrackActions(action As System.Action, startEngine As Boolean, actionName As String) Implements IExcelEngine.TryToForSmartTrackActions
        TryToForSmartTrackFunctions(Function()
                                        action()
                                        Return True
                                    End Function, startEngine, actionName)
    End Sub

    ''' <summary>Runs a SmartTrack step, in the engine or not as the caller says; a failure gives defaultValue.</summary>
    Public Function TryToForSmartTrackFunctions(Of T)(func As Func(Of T), startEngine As Boolean, actionName As String, Optional defaultValue As T = Nothing) As T Implements IExcelEngine.TryToForSmartTrackFunctions
        Dim result = defaultValue
        If startEngine Then
            InvokeWithEngine(Sub() result = func(), featureName:=actionName)
        Else
            Try
                result = func()
            Catch ex As Exception
                HandleException(ex, actionName)
            End Try
        End If
        Return result
    End Function

#End Region

#Region "Modelling"

    ''' <summary>Runs the clean actions on the saved file of the active workbook, which is then opened again. True when no action failed.</summary>
    Public Function TryClean(actions As IEnumerable(Of ICleanAction)) As Boolean Implements IExcelEngine.TryClean
        Dim succeeded = False
        InvokeWithEngine(Sub()
                             Dim workbook = Application.ActiveWorkbook
                             Dim path = workbook.FullName
                             workbook.Save()
                             workbook.Close(False)
                             Dim reports As New List(Of CleanReport)
                             Using document As New SpreadsheetDocumentCleanWrapper(path)
                                 For Each cleanAction In actions
                                     reports.Add(cleanAction.Clean(document))
                                 Next
                             End Using
                             Application.Workbooks.Open(path)
                             succeeded = reports.All(Function(report) report Is Nothing OrElse report.Failed = 0)
                         End Sub, WorkbookChecks(), featureName:="Clean")
        Return succeeded
    End Function

    Public Sub TryPrepare(actions As List(Of PrepareActionType)) Implements IExcelEngine.TryPrepare
        InvokeWithEngine(Sub() PrepareManager.Prepare(actions, Application.ActiveWorkbook.Saved), WorkbookChecks(), featureName:="Prepare")
    End Sub

    Public Sub TryOperation(type As OperationType) Implements IExcelEngine.TryOperation
        InvokeWithEngine(Sub() Call New RangeOperation(type, UserSettings.Instance.ApplyExcelArithmeticOperationsToAllCells, True).PerformOperationOnEntireSelection(Application.ActiveWindow.SelectedSheets, SelectedRange.AddressLocal), WorkbookChecks(True), featureName:=type.ToString())
    End Sub

    Public Sub TryToUseIfError() Implements IExcelEngine.TryToUseIfError
        NotInThisBuild("IFERROR")
    End Sub

    Public Sub Undo() Implements IExcelEngine.Undo
        Try
            ExcelToolbox.Undo.UndoManager.Undo()
        Catch ex As Exception
            HandleException(ex, "Undo")
        End Try
    End Sub

    ''' <summary>
    ''' Turns automatic coloring on or off: while on, the cells the user changes are colored at
    ''' once (not those the engine changes). Returns the new state.
    ''' </summary>
    Public Function ToggleAutocolor([on] As Boolean) As Boolean Implements IExcelEngine.ToggleAutocolor
        RemoveHandler Application.SheetChange, AddressOf ColorChangedCells
        If [on] Then AddHandler Application.SheetChange, AddressOf ColorChangedCells
        Return [on]
    End Function

    Private Sub ColorChangedCells(sheet As Object, target As Range)
        If IsRunning Then Return
        Try
            ExcelToolbox.Modeling.Autocolor.Autocolor.GetInstance().Color(target)
        Catch ex As Exception
            HandleException(ex, "Autocolor", displayErrors:=False)
        End Try
    End Sub

#End Region

#Region "Copy and paste"

    Private ReadOnly Property CopiedRange As Range
        Get
            Return CopyEventHandlers.CopiedRangeForAdvancedPaste
        End Get
    End Property

    Public Sub PasteExact(actionName As String) Implements IExcelEngine.PasteExact
        InvokeWithEngine(Sub() Call New ExactCopyPaste(CopiedRange, SelectedRange).PasteSpecial(actionName), WorkbookChecks(True), featureName:=actionName)
    End Sub

    Public Sub PasteDuplicate(actionName As String) Implements IExcelEngine.PasteDuplicate
        InvokeWithEngine(Sub() Call New DuplicateBlockCopyPaste(CopiedRange, SelectedRange).PasteSpecial(actionName), WorkbookChecks(True), featureName:=actionName)
    End Sub

    Public Sub FastFillRight(actionName As String) Implements IExcelEngine.FastFillRight
        InvokeWithEngine(Sub() Call New FastFiller(Application, New FillRightDirection()).Execute(actionName), WorkbookChecks(True), featureName:=actionName)
    End Sub

    Public Sub FastFillDown(actionName As String) Implements IExcelEngine.FastFillDown
        InvokeWithEngine(Sub() Call New FastFiller(Application, New FillDownDirection()).Execute(actionName), WorkbookChecks(True), featureName:=actionName)
    End Sub

    Public Sub PasteRowHeight(actionName As String) Implements IExcelEngine.PasteRowHeight
        InvokeWithEngine(Sub() Call New RowHeightCopyPaste(Application, CopiedRange).PasteRowHeights(actionName), WorkbookChecks(True), featureName:=actionName)
    End Sub

    Public Sub PasteNumberFormat(actionName As String) Implements IExcelEngine.PasteNumberFormat
        InvokeWithEngine(Sub() Call New NumberFormatCopyPaste(Application, CopiedRange).PasteNumberFormat(), WorkbookChecks(True), featureName:=actionName)
    End Sub

#End Region

#Region "Charts"

    Public Sub TryToCreateChart(chartBuilder As IChartBuilder) Implements IExcelEngine.TryToCreateChart
        InvokeWithEngine(Sub() chartBuilder.TryCreateChartFromSelection(), WorkbookChecks(), featureName:=chartBuilder.LorviLinAction.ToString())
    End Sub

    Public Sub TryToChangeSourceData(notifier As StackedWaterfallCreatedNotifier) Implements IExcelEngine.TryToChangeSourceData
        InvokeWithEngine(Sub() WaterfallBuilderBase.UpdateWaterfallSourceData(Application.ActiveChart, notifier), WorkbookChecks(), featureName:="ChangeSourceData")
    End Sub

    Public Sub TryToAddTotalDataLabelsToStackedChart() Implements IExcelEngine.TryToAddTotalDataLabelsToStackedChart
        InvokeWithEngine(Sub()
                             Dim chart As New TotalSeriesStackedChart(Application.ActiveChart)
                             If chart.IsValidChart() Then chart.AddTotalDataLabels()
                         End Sub, WorkbookChecks(), featureName:="TotalDataLabels")
    End Sub

    Public Sub TryToDisplayCagr() Implements IExcelEngine.TryToDisplayCagr
        InvokeWithEngine(Sub() CagrChartWrapperFactory.Create(Application.ActiveChart).CreateOrUpdateCagr(), WorkbookChecks(), featureName:="Cagr")
    End Sub

    Public Sub TryToDisplayCagrTableForm() Implements IExcelEngine.TryToDisplayCagrTableForm
        NotInThisBuild("CAGR table")
    End Sub

    Public Sub TryToUpdateCharts() Implements IExcelEngine.TryToUpdateCharts
        NotInThisBuild("Update charts")
    End Sub

    Public Sub TryToLaunchChartHelpForm() Implements IExcelEngine.TryToLaunchChartHelpForm
        NotInThisBuild("Chart help")
    End Sub

    ''' <summary>A chart made by the user gets LorviLin's format when the settings ask for it.</summary>
    Public Sub OnWorkbookNewChart(workbook As Workbook, newChart As Chart) Implements IExcelEngine.OnWorkbookNewChart
        If IsRunning Then Return
        Try
            ChartFormatter.AutoSmartFormatChart(newChart)
        Catch ex As Exception
            HandleException(ex, "OnWorkbookNewChart", displayErrors:=False)
        End Try
    End Sub

    ''' <summary>A new chart sheet is a new chart.</summary>
    Public Sub OnWorkbookNewSheet(workbook As Workbook, newSheet As Object) Implements IExcelEngine.OnWorkbookNewSheet
        Dim chart = TryCast(newSheet, Chart)
        If chart IsNot Nothing Then OnWorkbookNewChart(workbook, chart)
    End Sub

#End Region

#Region "Export and links"

    Public Sub OpenAdvancedExportWindow() Implements IExcelEngine.OpenAdvancedExportWindow
        InvokeWithEngine(Sub() AdvancedExporter.OpenWindow(NinjectKernel.Get(Of IModalWindowDisplayer)()), WorkbookChecks(), featureName:="AdvancedExport")
    End Sub

    Public Sub TryToExport(destination As ExportDestination, parametersForExport As ParametersForExport, featureLogName As String) Implements IExcelEngine.TryToExport
        InvokeWithEngine(Sub() ExporterBase.ExportCalledFromExcel(destination, parametersForExport, False, Application), WorkbookChecks(), featureName:=featureLogName)
    End Sub

    Public Sub TryToGoToDestination() Implements IExcelEngine.TryToGoToDestination
        InvokeWithEngine(Sub()
                             If Application.ActiveChart IsNot Nothing Then
                                 LastExportFinder.GoToLastExport(Application.ActiveChart)
                             Else
                                 LastExportFinder.GoToLastExport(SelectedRange)
                             End If
                         End Sub, WorkbookChecks(), featureName:="GoToDestination")
    End Sub

    Public Sub ShowOrHideLinksHighlight() Implements IExcelEngine.ShowOrHideLinksHighlight
        InvokeWithEngine(Sub() ExcelIndicatorHandler(Of LinksHilighterFactory).ShowOrHide(Application.ActiveSheet), WorkbookChecks(), featureName:="HighlightLinks")
    End Sub

    Public Sub ShowOrHideSizingGuide() Implements IExcelEngine.ShowOrHideSizingGuide
        InvokeWithEngine(Sub() ExcelIndicatorHandler(Of SizingGuideFactory).ShowOrHide(Application.ActiveSheet), WorkbookChecks(), featureName:="SizingGuide")
    End Sub

    Public Sub DisplayLinkInfo() Implements IExcelEngine.DisplayLinkInfo
        NotInThisBuild("Link information")
    End Sub

#End Region

#Region "Send and print"

    Public Sub TrySendSelectionInBody() Implements IExcelEngine.TrySendSelectionInBody
        InvokeWithEngine(Sub()
                             If DefaultMailClient.GetDefaut() <> HandledMailClients.Lotus Then Throw New NotSupportedException("Sending the selection in a mail's body needs Lotus Notes.")
                             LotusToolBox.PopMailAndPaste(Application.Selection, XlPictureAppearance.xlScreen)
                         End Sub, WorkbookChecks(), featureName:="SendSelectionInBody")
    End Sub

    ''' <summary>Opens a new mail with a copy of the active workbook attached.</summary>
    Public Sub TrySendSheetsOrSelection() Implements IExcelEngine.TrySendSheetsOrSelection
        InvokeWithEngine(Sub()
                             Dim workbook = Application.ActiveWorkbook
                             Dim copyPath = IO.Path.Combine(IO.Path.GetTempPath(), workbook.Name)
                             workbook.SaveCopyAs(copyPath)
                             MailOpener.PopMailWithObjectModelAndAttachment("", workbook.Name, "", "", copyPath)
                         End Sub, WorkbookChecks(), featureName:="SendSheetsOrSelection")
    End Sub

    Public Sub TrySmartPrint() Implements IExcelEngine.TrySmartPrint
        NotInThisBuild("Smart print")
    End Sub

#End Region

#Region "Themes and prompts"

    Public Sub OpenThemeManager() Implements IExcelEngine.OpenThemeManager
        InvokeWithEngine(Sub() Call New ThemeManagerWindow(New ThemeManagerViewModel(Application, StyleLibrary.GetInstance())).SaferShowDialogWithOwner(), featureName:="ThemeManager")
    End Sub

    ''' <summary>Asks the user to pick a cell; its reference, or Nothing when none was picked.</summary>
    Public Function PromptUserForCellReference(prompt As String) As String Implements IExcelEngine.PromptUserForCellReference
        Dim viewModel As New CellReferencePromptViewModel(prompt, Application)
        Dim window As New CellReferencePrompt(viewModel)
        window.SaferShowDialogWithOwner()
        Return viewModel.CellReference
    End Function

#End Region

End Class
