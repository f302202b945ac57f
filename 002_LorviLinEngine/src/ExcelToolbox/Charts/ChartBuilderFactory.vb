Namespace ExcelToolbox.Charts
    ''' <summary>The builder that creates a LorviLin chart of the requested kind from the selection.</summary>
    Public NotInheritable Class ChartBuilderFactory
        Private Sub New()
        End Sub

        Public Shared Function GetChartBuilder(type As Charting.ChartType) As IChartBuilder
            Select Case type
                Case Charting.ChartType.Bridge
                    Return New Waterfall.WaterfallBuilder()
                Case Charting.ChartType.OldStackedWaterfall
                    Return New Waterfall.OldStackedWaterfallBuilder()
                Case Charting.ChartType.StackedWaterfall
                    ' A new stacked waterfall shows every segment: neither pillars nor variations consolidated.
                    Return New Waterfall.StackedWaterfallBuilder(New Excel.Charts.StackedWaterfallOptions(), New Excel.Charts.Waterfall.StackedWaterfallCreatedNotifier())
                Case Else
                    Throw New NotSupportedException($"No chart builder creates a {type} chart.")
            End Select
        End Function
    End Class
End Namespace
