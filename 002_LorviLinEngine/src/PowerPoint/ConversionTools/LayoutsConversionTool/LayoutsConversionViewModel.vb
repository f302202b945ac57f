' Backs the layouts tab of the conversion tools by wrapping a `LayoutAdjustmentsService`. It
' builds one row view model per layout conversion. All rows share a single list of target layout
' view models. It also exposes a command that loads destination and source previews. A resettable
' task monitor reruns the service's `AdjustAndApply` through the main-thread dispatcher.
Imports System.ComponentModel
Imports System.Windows.Input
Imports LorviLin.Common.Language
Imports LorviLin.Common.Language.Messages
Imports LorviLin.Engine.PowerPoint.Presentation
Imports LorviLin.Engine.PowerPoint.SlideConverter.Models
Imports LorviLin.Engine.PowerPoint.SlideConverter.UI.Destination.ViewModels
Imports LorviLin.Engine.Tools.UI.WPF.AsyncTask
Imports LorviLin.Engine.Tools.UI.WPF.Layout
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands
Imports LorviLin.Stats.Tracking

Namespace PowerPoint.ConversionTools.LayoutsConversionTool
Public Class LayoutsConversionViewModel
	Implements IActivable

	Public ReadOnly Property ReRunTaskMonitor As ResetableTaskMonitor(Of Boolean)

	Public ReadOnly Property LayoutConversions As List(Of LayoutConversionViewModel)

	Private ReadOnly _layoutAdjustmentsService As LayoutAdjustmentsService

	Public Sub New(layoutAdjustmentsService As LayoutAdjustmentsService)
		_layoutAdjustmentsService = layoutAdjustmentsService
		' The monitor's action marshals `AdjustAndApply` onto the main-thread dispatcher.
		ReRunTaskMonitor = TaskMonitorFactory.BuildResetable(
			Sub()
				Engine.Instance.MainThreadDispatcher.Invoke(New Action(AddressOf _layoutAdjustmentsService.AdjustAndApply))
			End Sub)
		' Must follow the assignment of `_layoutAdjustmentsService`, which the builder reads.
		LayoutConversions = CreateLayoutConversionViewModel()
	End Sub

	Private Function CreateLayoutConversionViewModel() As List(Of LayoutConversionViewModel)
		' Built once and handed to every row, so 3 conversions with 5 target layouts create 5
		' target view models, not 15.
		Dim allTargetLayoutViewModels = _layoutAdjustmentsService.TargetLayouts.Select(Function(layout)
			Return New LayoutViewModel(layout, _layoutAdjustmentsService.DestinationPreviewLoader(layout.FullName))
		End Function).ToList
		Return _layoutAdjustmentsService.LayoutConversions.Select(Function(layoutConversion)
			' Source previews come from a separate loader, keyed by the source layout's full name.
			Dim previewLoader = _layoutAdjustmentsService.SourcePreviewLoader(layoutConversion.Source.FullName)
			Dim viewModel = New LayoutViewModel(layoutConversion.Source, previewLoader)
			Return New LayoutConversionViewModel(layoutConversion, viewModel, allTargetLayoutViewModels,
										AddressOf CollapseAllConversions)
		End Function).ToList
	End Function

	''' <summary>
	''' Passed to each row as a callback. It collapses every row, including the one that called it.
	''' </summary>
	Private Sub CollapseAllConversions()
		LayoutConversions.ForEach(Sub(conversionViewModel)
									  conversionViewModel.IsExpanded = False
								  End Sub)
	End Sub

	''' <summary>
	''' Property initializer bound to this instance; `LoadLayoutPreviews` loads destination previews
	''' before source previews.
	''' </summary>
	Public Property LoadLayoutPreviewsCommand As ICommand = New ActionCommand(AddressOf LoadLayoutPreviews, True, "layouts conversion preview loading ")


	Private Sub LoadLayoutPreviews()
		_layoutAdjustmentsService.DestinationPreviewLoader.Load()
		_layoutAdjustmentsService.SourcePreviewLoader.Load()
	End Sub

	Public ReadOnly Property Header As String Implements IActivable.Header
		Get
			Return Messages.PowerPoint.ConversionTools.LayoutsHeaderText
		End Get
	End Property

	Public ReadOnly Property IconKey As String Implements IActivable.IconKey
		Get
			Return "LayoutIcon"
		End Get
	End Property

	''' <summary>
	''' Records a tracking action each time the tab is activated.
	''' </summary>
	Public Sub OnActivation() Implements IActivable.OnActivation
		StatsTracker.TrackSingleAction(LorviLinActions.PPTConversionToolsDisplayLayoutTab)
	End Sub
End Class
End Namespace
