' Builds the list of visibility appliers for a chart, choosing one of two fixed sets by whether
' ChartTypeMarker.IsWaterfall reports the chart as a waterfall. Each call returns a fresh list of
' eleven new applier instances, one for each element: legend, two axes, two axis titles, four
' gridline kinds, chart title and data labels. Both sets use that same order, and the waterfall
' set reuses the standard axis-title appliers.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.Excel.Charts.SmartFormat.ChartElementsVisibility.WaterfallAppliers
Imports LorviLin.Engine.Excel.Charts.SmartFormat.ChartElementsVisibility.StandardChartAppliers

Namespace Excel.Charts.SmartFormat.ChartElementsVisibility
    Public Class ChartElementVisibilityApplierFactory

        ''' <summary>
        ''' The chart is inspected only here, and the caller gets a new mutable list that it can
        ''' iterate, reorder or extend without affecting later calls.
        ''' </summary>
        Public Shared Function CreateAllAppliers(chart As Chart) As IList(Of IChartElementVisibilityApplier)
            If ChartTypeMarker.IsWaterfall(chart) Then
                Return CreateForWaterfall()
            Else
                Return CreateForStandardChart()
            End If
        End Function

        ''' <summary>
        ''' Each axis applier is added before its title and gridline appliers, which reach the axis
        ''' object through ChartElementsApplier rather than through chart.HasAxis.
        ''' </summary>
        Private Shared Function CreateForStandardChart() As IList(Of IChartElementVisibilityApplier)
            Dim appliers = New List(Of IChartElementVisibilityApplier)()
            appliers.Add(New LegendVisibilityApplier())
            
            appliers.Add(New CategoryAxisVisibilityApplier())
            appliers.Add(New ValueAxisVisibilityApplier())
            
            appliers.Add(New CategoryAxisTitleVisibilityApplier())
            appliers.Add(New ValueAxisTitleVisibilityApplier())
            
            appliers.Add(New MinorCategoryGridlinesVisibilityApplier())
            appliers.Add(New MinorValueGridlinesVisibilityApplier())
            appliers.Add(New MajorCategoryGridlinesVisibilityApplier())
            appliers.Add(New MajorValueGridlinesVisibilityApplier())
            
            appliers.Add(New ChartTitleVisibilityApplier())
            
            appliers.Add(New DataLabelsVisibilityApplier())
            
            Return appliers
        End Function
        
        Private Shared Function CreateForWaterfall() As IList(Of IChartElementVisibilityApplier)
            Dim appliers = New List(Of IChartElementVisibilityApplier)()
            appliers.Add(New WaterfallLegendVisibilityApplier)
            
            appliers.Add(New WaterfallCategoryAxisVisibilityApplier)
            appliers.Add(New WaterfallValueAxisVisibilityApplier)

            ' The standard title appliers are reused, so waterfall axis titles also return early
            ' on PreserveExcelDefaultVisibility.
            appliers.Add(New CategoryAxisTitleVisibilityApplier)
            appliers.Add(New ValueAxisTitleVisibilityApplier)
            
            appliers.Add(New WaterfallMinorCategoryGridlinesVisibilityApplier)
            appliers.Add(New WaterfallMinorValueGridlinesVisibilityApplier)
            appliers.Add(New WaterfallMajorCategoryGridlinesVisibilityApplier)
            appliers.Add(New WaterfallMajorValueGridlinesVisibilityApplier)
            
            appliers.Add(New WaterfallChartTitleVisibilityApplier)
            
            appliers.Add(New WaterfallDataLabelsVisibilityApplier)
            Return appliers
        End Function

    End Class
End Namespace
