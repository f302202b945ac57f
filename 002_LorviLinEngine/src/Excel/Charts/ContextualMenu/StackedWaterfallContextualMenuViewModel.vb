' Backs the stacked waterfall options window. It holds the chart and the Excel window that was
' active when it was built, and it exposes two stacking toggles that are the inverse of the
' chart's consolidation options. Each toggle setter ignores unchanged values, raises change
' notification and records a usage action. It then writes the inverted flag to the chart after
' reactivating the captured window, and pumps engine events afterwards.
Imports System.Windows.Input
Imports LorviLin.Common.Wpf
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace Excel.Charts.ContextualMenu
Public Class StackedWaterfallContextualMenuViewModel
	Inherits NotifyPropertyChangedBase

#Region "Properties"

	Public ReadOnly Property ChartWindow As Microsoft.Office.Interop.Excel.Window
	Public ReadOnly Property Chart As Microsoft.Office.Interop.Excel.Chart
	Private _dropDownIsOpen As Boolean = False
	Private _StackPillars As Boolean
	Private _StackVariations As Boolean
	Public Property StackVariationsIsVisible As Boolean = True

	Public Property ButtonCommand As ICommand = New ActionCommand(AddressOf ToggleDropDown,
	                                                               True,
	                                                               "Stacked Waterfall Chart - Open Drop Down")

	Public Property DropDownIsOpen As Boolean
		Get
			Return _dropDownIsOpen
		End Get
		Set(value As Boolean)
			_dropDownIsOpen = value
			NotifyPropertiesChanged({NameOf(DropDownIsOpen)})
		End Set
	End Property

	Public Property StackPillars As Boolean
		Set(value As Boolean)
			' A binding can write back the current value; returning early avoids a duplicate
			' tracking action and a needless chart update.
			If value = _StackPillars Then Exit Property
			_StackPillars = value
			NotifyPropertyChanged(NameOf(StackPillars))
			StatsTracker.TrackSingleAction(LorviLinActions.XLSStackWaterfallPillarsOption)
			UpdateChartWithNewConsolidatePillarsValue(value)
		End Set
		Get
			Return _StackPillars
		End Get
	End Property

	Public Property StackVariations As Boolean
		Set(value As Boolean)
			If value = _StackVariations Then Exit Property
			_StackVariations = value
			NotifyPropertyChanged(NameOf(StackVariations))
			StatsTracker.TrackSingleAction(LorviLinActions.XLSStackWaterfallVariationsOption)
			UpdateChartWithNewConsolidateVariationsValue(value)
		End Set
		Get
			Return _StackVariations
		End Get
	End Property

#End Region

#Region "Construction"

	Public Sub New(chart As Microsoft.Office.Interop.Excel.Chart)
		_Chart = chart
		_ChartWindow = chart.Application.ActiveWindow
		Dim Options = StackedWaterfall.GetOptions(chart)
		' Stays True by default, and becomes False when the chart does not support editing
		' consolidated variations.
		StackVariationsIsVisible = StackedWaterfall.SupportsEditingConsolidateVariations(chart)
		' Stacking is the opposite of consolidating: ConsolidatePillars True gives StackPillars
		' False, and later setting StackPillars True calls SetConsolidatePillars(Chart, False).
		' The backing fields are set directly, so construction neither tracks an action nor writes
		' to the chart.
		_StackPillars = Not Options.ConsolidatePillars
		_StackVariations = Not Options.ConsolidateVariations
	End Sub

#End Region

#Region "Public Methods"

	Private Sub ToggleDropDown()
		DropDownIsOpen = Not DropDownIsOpen
		' After the drop-down toggles, focus goes back to the window captured at construction.
		ChartWindow.Activate()
	End Sub

	Private Sub UpdateChartWithNewConsolidatePillarsValue(newValue As Boolean)
		UpdateChartAfterOptionSwitch(Sub() StackedWaterfall.SetConsolidatePillars(Chart, Not newValue))
	End Sub

	Private Sub UpdateChartWithNewConsolidateVariationsValue(newValue As Boolean)
		UpdateChartAfterOptionSwitch(Sub() StackedWaterfall.SetConsolidateVariations(Chart, Not newValue))
	End Sub

	Private Sub UpdateChartAfterOptionSwitch(switchOption As Action)
		ChartWindow.Activate()
		switchOption.Invoke()
		Global.LorviLin.Engine.Engine.Instance.DoEvents(True)
	End Sub

#End Region

End Class
End Namespace
