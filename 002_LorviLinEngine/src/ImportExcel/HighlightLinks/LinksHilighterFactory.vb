' Builds the link-highlighting indicator for the active sheet and shows Yes/No confirmation
' dialogs when highlights fail during closing or saving. The private indicator holds a chart
' highlighter and a range highlighter. Show adds up their highlight counts and records the total
' with StatsTracker, and Hide removes the highlights of both.
Imports System.Windows.Forms
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ImportExcel.DirtyIndicator
Imports LorviLin.Stats.Tracking

Namespace ImportExcel.HighlightLinks
    Public Class LinksHilighterFactory : Implements IExcelIndicatorFactory
        Public Function Build(activeSheet As Object) As IExcelIndicator Implements IExcelIndicatorFactory.Build
            Return New InternalLinksHilighter(activeSheet)
        End Function

        Public Function ShowClosingErrorMessage() As DialogResult Implements IExcelIndicatorFactory.ShowClosingErrorMessage
            Return UserDialog.ShowMessageBox(Messages.HighlightsFailure.ConfirmClosingMessage, Messages.HighlightsFailure.ConfirmClosing, MessageBoxButtons.YesNo)
        End Function

        Public Function ShowSavingErrorMessage() As DialogResult Implements IExcelIndicatorFactory.ShowSavingErrorMessage
            Return UserDialog.ShowMessageBox(Messages.HighlightsFailure.ConfirmSavingMessage, Messages.HighlightsFailure.ConfirmSaving, MessageBoxButtons.YesNo)
        End Function

        Private Class InternalLinksHilighter : Implements IExcelIndicator
            Private ReadOnly _chartHighlighter As ChartHighlighter
            Private ReadOnly _rangeHighlighter As RangeHighlighter

            Public Sub New(activeSheet As Object)
                ' Each TryCast gives Nothing for a sheet of the other type, so at most one of the
                ' two variables is set. Both highlighters receive whatever matched.
                Dim activeWorksheet = TryCast(activeSheet, Microsoft.Office.Interop.Excel.Worksheet)
                Dim activeChartSheet = TryCast(activeSheet, Microsoft.Office.Interop.Excel.Chart)

                _rangeHighlighter = New RangeHighlighter(activeWorksheet)
                _chartHighlighter = New ChartHighlighter(activeWorksheet, activeChartSheet)
            End Sub

            Public Sub AssertCanShow() Implements IExcelIndicator.AssertCanShow
                ' No parameter to assert
            End Sub

            Public Sub Show() Implements IExcelIndicator.Show
                ' The chart highlighter runs first, and the combined count becomes the tracked
                ' metadata.
                Dim nbHighlightedLinks = _chartHighlighter.Show() + _rangeHighlighter.Show()

                Dim metadata = New ExportIndicatorMetadata(nbHighlightedLinks)
                StatsTracker.TrackSingleAction(LorviLinActions.XLSHighlightLinks, metadata)
            End Sub

            Public Function Hide() As Boolean Implements IExcelIndicator.Hide
                ' AndAlso short-circuits, so when removing the chart highlights returns False, the
                ' range highlighter's Hide is never called.
                Return _chartHighlighter.Hide() AndAlso _rangeHighlighter.Hide()
            End Function
        End Class
    End Class
End Namespace
