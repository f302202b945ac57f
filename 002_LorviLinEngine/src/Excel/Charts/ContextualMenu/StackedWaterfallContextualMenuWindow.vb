Imports System.ComponentModel
Imports System.Windows.Interop
Imports System.Windows.Markup
Imports LorviLin.Engine.Tools.Extensions.WindowExtensions
Imports LorviLin.Engine.Tools.WindowsAPI

Namespace Excel.Charts.ContextualMenu
Public Class StackedWaterfallContextualMenuWindow

#Region "Constants"

	''' <summary>
	''' Number of pixels separating the buttons from the chart.
	''' </summary>
	''' <remarks></remarks>
	Private Const VerticalOffset As Integer = 5

#End Region

#Region "Properties"

	Private ReadOnly Property ViewModel As StackedWaterfallContextualMenuViewModel
		Get
			' This assumes the DataContext is a StackedWaterfallContextualMenuViewModel.
			Return DataContext
		End Get
	End Property

#End Region

#Region "Construction"

	''' <summary>The stacking options of the chart, placed above its top right corner once shown.</summary>
	Public Sub New(chart As Microsoft.Office.Interop.Excel.Chart)
		DataContext = New StackedWaterfallContextualMenuViewModel(chart)
		InitializeComponent()
		AddHandler Loaded, Sub(sender, e) SetPosition()
	End Sub

	Public Overloads Sub Show()
		MyBase.Show()

		' Focus goes back to Excel after showing, so the pop-up does not keep keyboard focus.
		FocusOnOwner()
		ViewModel.Chart.Application.ActiveWindow.Activate()
	End Sub

	Private Sub FocusOnOwner()
		Dim ParentHandle = New IntPtr(ViewModel.Chart.Application.Hwnd)
		SetOwner(Me, ParentHandle)
		NativeAPI.SetFocus(ParentHandle)
	End Sub


	Private Sub SetPosition()

		Dim Pane = ViewModel.ChartWindow.ActivePane
		' The cast holds only for embedded charts. OpenContextualMenuWindow excludes chart sheets.
		Dim ChartObject = DirectCast(ViewModel.Chart.Parent, Microsoft.Office.Interop.Excel.ChartObject)
		' The right edge is aligned with the chart's right edge. Example: 600 px / 1.5 scaling -
		' 100 width = 300.
		Left = Pane.PointsToScreenPixelsX(ChartObject.Left + ChartObject.Width) / WindowPosition.XScaling - Me.Width
		Top = Pane.PointsToScreenPixelsY(ChartObject.Top) / WindowPosition.YScaling - Button.Height - VerticalOffset
	End Sub

#End Region

End Class
End Namespace
