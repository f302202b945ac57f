' Reacts to Excel copy and cut. On copy it remembers the copied selection for later advanced
' pastes. On both copy and cut it marks any selected charts and asks the links highlighter to hide
' itself on the active sheet. A copy swallows every exception, while a cut lets errors from the
' hide call through.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Engine.ImportExcel.HighlightLinks
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.CopyPaste
	Public Class CopyEventHandlers
		''' <summary>
		''' Set only by OnExcelCopy; it is Nothing when the selection at copy time is not a cell
		''' range.
		''' </summary>
		Public Shared ReadOnly Property CopiedRangeForAdvancedPaste As Range

		Public Shared Sub OnExcelCopy(application As Application)
			Try
				_copiedRangeForAdvancedPaste = TryCast(application.Selection, Range)
				TryTagChart(application)
				ExcelIndicatorHandler(Of LinksHilighterFactory).TryHideInActiveSheet()
			Catch
			End Try
		End Sub

		Public Shared Sub OnExcelCut(application As Application)
			TryTagChart(application)
			ExcelIndicatorHandler(Of LinksHilighterFactory).TryHideInActiveSheet()
		End Sub

		Private Shared Sub TryTagChart(application As Application)
			Try
				' Chart tagging failures are only logged, so copy and cut still go ahead without
				' the marker.
				Dim charts = application.GetSelectedCharts()
				For Each chart In charts
					ChartCopyMarker.MarkChartForCopy(chart)
				Next
			Catch e As Exception
				Log.Error("Could not tag chart", e)
			End Try
		End Sub
	End Class
End Namespace
