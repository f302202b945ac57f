' Backs the advanced export dialog. The constructor loads the saved destination and options from
' user settings and records whether Excel's current selection is chart content. The bound
' properties hold the user's edits and raise change notifications. The command closes the window,
' writes the choices back to user settings and then starts the export from Excel. Because settings
' are saved before the export call, they are kept even if the export throws.
Imports System.Windows.Input
Imports LorviLin.Engine.ImportExcel.Exporter
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.ExcelExport
Imports LorviLin.Engine.Config
Imports LorviLin.Engine.Excel
Imports LorviLin.Engine.Config.LocalSettings
Imports LorviLin.Engine.ImportExcel
Imports LorviLin.Engine.Tools
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.AdvancedExport.ViewModels
Public Class AdvancedExportWindowViewModel
  Inherits NotifyPropertyChangedBase

  Public Property AdvancedExportCommand As ICommand

  Private _destination As ExportDestination
  Private _optionResizeBeforeExport As Boolean
  Private _optionPreserveHiddenCells As Boolean
  Private _optionPreserveWidth As Boolean

  Public Property Destination As ExportDestination
    Get
      Return _destination
    End Get
    Set(value As ExportDestination)
      ' Each setter returns early on an unchanged value, so no change notification is raised; the
      ' three option properties follow the same pattern.
      If value = _destination Then Return
      _destination = value
      NotifyPropertyChanged("Destination")
    End Set
  End Property

  Public Property OptionResizeBeforeExport As Boolean
    Get
      Return _optionResizeBeforeExport
    End Get
    Set(value As Boolean)
      If value = _optionResizeBeforeExport Then Return
      _optionResizeBeforeExport = value
      NotifyPropertyChanged("OptionResizeBeforeExport")
    End Set
  End Property

  Public Property OptionPreserveHiddenCells As Boolean
    Get
      Return _optionPreserveHiddenCells
    End Get
    Set(value As Boolean)
      If value = _optionPreserveHiddenCells Then Return
      _optionPreserveHiddenCells = value
      NotifyPropertyChanged("OptionPreserveHiddenCells")
    End Set
  End Property

  Public Property OptionPreserveWidth As Boolean
    Get
      Return _optionPreserveWidth
    End Get
    Set(value As Boolean)
      If value = _optionPreserveWidth Then Return
      _optionPreserveWidth = value
      NotifyPropertyChanged("OptionPreserveWidth")
    End Set
  End Property

  Public ReadOnly Property IsChartSelected As Boolean

  Public Sub New()
    AdvancedExportCommand = New ActionCommand(AddressOf TryAdvanceExportDocument, True, "Advanced export")
    Dim excelSelectionType = ToolsExcel.ApplicationState.GetSelectionType(Engine.Excel.Application)
    ' True only when Excel reports chart content as the selection type; it is fixed at
    ' construction and never refreshed while the window is open.
    _IsChartSelected = excelSelectionType = ToolsExcel.ApplicationState.ExcelSelectionType.SelTypeChartContent
    Destination = UserSettings.Instance.AdvancedExportSettings.Destination
    Dim options = UserSettings.Instance.AdvancedExportSettings.Options
    ' A missing options object or missing value gives False for resize and hidden cells, while
    ' PreserveWidth below defaults to True in that case. The fields are set directly, so no
    ' notifications fire here, unlike Destination above, which goes through its setter.
    _optionResizeBeforeExport = options?.ResizeBeforeExport IsNot Nothing AndAlso options.ResizeBeforeExport
    _optionPreserveHiddenCells = options?.PreserveHiddenCells IsNot Nothing AndAlso options.PreserveHiddenCells
    _optionPreserveWidth = If(options?.PreserveWidth, True)

  End Sub

  Private Sub TryAdvanceExportDocument(window As System.Windows.Window)
    ' The window is closed before any export work starts, so messages or windows raised by the
    ' export appear after this dialog is gone.
    window.Close()
    Dim options = New ExportOptions(OptionResizeBeforeExport, OptionPreserveHiddenCells, OptionPreserveWidth)
    Dim exportParameters = New ParametersForExport(options, False)
    LocalSettings.UserSettings.Instance.AdvancedExportSettings = New AdvancedExportSettings(Destination, options)
    ' True marks the call as an advanced export; the stats action is only tracked after this call
    ' returns, so an exception here skips it.
    ExporterBase.ExportCalledFromExcel(Destination, exportParameters, True, Engine.Excel.Application)
    StatsTracker.TrackSingleAction(LorviLinActions.EXCEL_ADVANCED_EXPORT_REQUEST)
  End Sub
End Class
End Namespace
