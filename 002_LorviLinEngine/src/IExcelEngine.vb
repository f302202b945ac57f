' Contract for the Excel side of the engine, extending IEngine over the Excel interop Application.
' It covers workbook commands, panes and quick-access actions. Most Try-prefixed members are Subs
' with no result. TryClean returns a Boolean. The TryToForSmartTrack pair wraps a caller's Action
' or Func, and the Func form takes an optional default value. Several paste and fill commands
' carry an actionName string alongside the work itself.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Excel.Modeling.Clean.Action
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.ExcelToolbox.Charts
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ExcelToolbox.Modeling.Prepare
Imports LorviLin.Engine.ExcelToolbox.Operation
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.Tools.TaskPaneWrapper
Imports LorviLin.Engine.Excel.Commands

Public Interface IExcelEngine
    Inherits IEngine

    ''' <summary>
    ''' Settable, unlike the read-only CommandInvoker below.
    ''' </summary>
    Property Application As Application

    ReadOnly Property CommandInvoker As ILorviLinCommandInvoker

#Region " Workbook "

#Region " Modeling "

    Sub AnonymizeWorkbook()

    Sub ApplyFontNameInWorkbook()
#End Region

#Region " Develop "

    ''' <summary>
    ''' A single Boolean chooses the mode; ToggleAutocolor further down also takes a flag and
    ''' returns a Boolean.
    ''' </summary>
    Sub Autocolor(ByVal color As Boolean)

    Sub CopyChartColor()
    Sub CreateSampleDocument()

    Sub DisplayChangeColorInWorkbook()

#End Region

#Region " Finalize "

    Sub DisplayCleanForm()
    Sub DisplayPrepareForm()
    Sub DisplaySmartPainter()
    Sub FocusSmartTrackPane()

    ''' <summary>
    ''' Insert a Table of Contents in the ActiveSheet at Position (1,1)
    ''' </summary>
    Sub InsertToc(actionName As String, workbookSaveHelper As WorkbookSaveHelper)

    Sub LaunchChartLabelDesigner()

#End Region

    Sub LockWorkbook()

    Sub PasteChartColor()

#End Region

#Region " Panes "

#Region " Build "

    ''' <summary>
    ''' Two independent flags, precedentMode and auditLastCell, are passed on every call with no
    ''' defaults.
    ''' </summary>
    Sub ToggleSmartTrack(ByVal precedentMode As Boolean, ByVal auditLastCell As Boolean)

#End Region

#End Region

#Region " Quick Access Toolbar "

    Function TryClean(ByVal actions As IEnumerable(Of ICleanAction)) As Boolean 'Return true if no action raised a failure

    ''' <summary>
    ''' Takes a List of PrepareActionType values, not action objects as TryClean does.
    ''' </summary>
    Sub TryPrepare(ByVal actions As List(Of PrepareActionType))

    Sub TryOperation(ByVal type As OperationType)

    Sub TrySendSelectionInBody()

    Sub TrySendSheetsOrSelection()

    Sub TrySmartPrint()

    Sub TryToChangeSourceData(ByVal notifier As StackedWaterfallCreatedNotifier)

    ''' <summary>
    ''' The caller's IChartBuilder decides what chart is built, so one entry point serves every
    ''' builder.
    ''' </summary>
    Sub TryToCreateChart(chartBuilder As IChartBuilder)

    Sub TryToAddTotalDataLabelsToStackedChart()
    Sub TryToDisplayCagr()
    Sub TryToDisplayCagrTableForm()

#Region " Toolbox "

#Region " Communicate "

#Region " Export "

    Sub OpenAdvancedExportWindow()
    ''' <summary>
    ''' ParametersForExport is bracketed, which VB allows around any identifier; the brackets do not
    ''' change the type.
    ''' </summary>
    Sub TryToExport(destination As ExportDestination, parametersForExport As [ParametersForExport], featureLogName As String)

#End Region

#End Region

#End Region

    Sub TryToGoToDestination()

#Region " Open AI "


    Sub TryToLaunchChartHelpForm()

#End Region

    Sub TryToUpdateCharts()

    Sub TryToUseIfError() 'Specific case for old project and calibrage purpose

    Sub Undo() 'Undo last operation.

    Sub UnlockWorkbook()

#End Region

    'These are the events raised by ThisWorkbook in thisworkbook source 
    'code. Declaring these in the base class allows to declare the events
    'without the winform module having a reference to thisworkbook type
    'due to circular reference workbook -> winform engine -> workbook
    Sub OnWorkbookNewChart(workbook As Workbook, newChart As Chart)
    ''' <summary>
    ''' The new sheet is typed Object because Excel's NewSheet event can deliver either a worksheet
    ''' or a chart sheet.
    ''' </summary>
    Sub OnWorkbookNewSheet(workbook As Workbook, newSheet As Object)

    ''' <summary>
    ''' The parameter is written [on] because On is a VB keyword.
    ''' </summary>
    Function ToggleAutocolor([on] As Boolean) As Boolean

#Region " Context Panes "

    ''' <summary>
    ''' The same startEngine and actionName arguments as the function form below, but no value comes
    ''' back.
    ''' </summary>
    Sub TryToForSmartTrackActions(action As Action, startEngine As Boolean, actionName As String)
    ''' <summary>
    ''' defaultValue is Optional and Nothing, which for a value type T is its zero value: for
    ''' example, 0 for Integer or False for Boolean.
    ''' </summary>
    Function TryToForSmartTrackFunctions(Of T)(func As Func(Of T), startEngine As Boolean, actionName As String, Optional defaultValue As T = Nothing) As T

#End Region

    ''' <summary>
    ''' Like the other paste and fill commands below it, takes an actionName string naming the
    ''' operation.
    ''' </summary>
    Sub PasteExact(actionName As String)

    Sub PasteDuplicate(actionName As String)

    Function ShowExplorerPane() As CustomTaskPaneCollectionWrapper

    Sub FastFillRight(actionName As String)

    Sub FastFillDown(actionName As String)

    Sub PasteRowHeight(actionName As String)

    Sub PasteNumberFormat(actionName As String)

    Sub ShowOrHideLinksHighlight()
    Sub DisplayLinkInfo()
    Sub OpenThemeManager()

    Sub ShowOrHideSizingGuide()
    ''' <summary>
    ''' Returns the reference as a String, the same text form as
    ''' IExcelTocSettings.SheetHeadingCellReference.
    ''' </summary>
    Function PromptUserForCellReference(prompt As String) As String

End Interface
