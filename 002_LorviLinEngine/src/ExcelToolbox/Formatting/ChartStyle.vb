Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Excel.Charts.SmartFormat
Imports LorviLin.Engine.Excel.MiseEnPage.DTO

Namespace ExcelToolbox.Formatting
    ''' <summary>
    ''' The chart part of a style of the style library: colours, fonts, legend, axes, titles,
    ''' gridlines, series and waterfall settings that smart format gives a chart. ChartStyleDTO
    ''' stores it.
    ''' </summary>
    <Serializable()>
    Public Class ChartStyle
        Public Property CustomColors As ColorList
        Public Property FontDefaut As String
        Public Property FontDefaultSize As Single

        Public Property HasLegend As ChartElementVisibility
        Public Property LegendPosition As XlLegendPosition
        Public Property LegendFont As RngFont
        Public Property LegendBorder As RngBorderItem
        Public Property LegendBackground As Integer?
        Public Property LegendColorIndex As XlColorIndex
        Public Property LegendFillVisibility As ShapeVisibility
        Public Property LegendLineVisibility As ShapeVisibility

        Public Property HasCategoryAxis As ChartElementVisibility
        Public Property CategoryAxisStyle As AxisStyle
        Public Property HasValueAxis As ChartElementVisibility
        Public Property ValueAxisStyle As AxisStyle
        Public Property HasCategoryAxisTitle As ChartElementVisibility
        Public Property CategoryAxisTitleStyle As ChartLabelStyle
        Public Property HasValueAxisTitle As ChartElementVisibility
        Public Property ValueAxisTitleStyle As ChartLabelStyle
        Public Property AxisTitleFont As RngFont
        Public Property TicksFont As RngFont

        Public Property HasChartTitle As ChartElementVisibility
        Public Property ChartTitleFont As RngFont
        Public Property ChartTitleBorder As RngBorderItem
        Public Property ChartTitleBackground As Integer?
        Public Property ChartTitleColorIndex As XlColorIndex
        Public Property ChartTitleFillVisibility As ShapeVisibility
        Public Property ChartTitleLineVisibility As ShapeVisibility
        Public Property ChartTitlePosition As XlChartElementPosition
        Public Property ChartTitleTopPosition As Double
        Public Property ChartTitleLeftPosition As Double

        Public Property Outline As RngBorderItem
        Public Property PlotAreaBorder As BorderStyleDTO
        Public Property HasMajorCategoryGridlines As ChartElementVisibility
        Public Property HasMajorValueGridlines As ChartElementVisibility
        Public Property HasMinorCategoryGridlines As ChartElementVisibility
        Public Property HasMinorValueGridlines As ChartElementVisibility
        Public Property MajorGridlines As Dictionary(Of XlAxisType, GridLineStyle)
        Public Property MinorGridlines As Dictionary(Of XlAxisType, GridLineStyle)

        Public Property RegularChartSeriesOverlap As Integer?
        Public Property RegularChartGapWidth As Integer?
        Public Property WaterfallChartSeriesOverlap As Integer?
        Public Property WaterfallChartGapWidth As Integer?
        Public Property SerieStyles As List(Of SeriesStyle)

        Public Property WaterfallResultLabelFont As RngFont
        Public Property WaterfallPositiveLabelFont As RngFont
        Public Property WaterfallNegativeLabelFont As RngFont
        Public Property DisplayWaterfallLabelsAboveAndBelowBars As Boolean

        ''' <summary>
        ''' When positive and negative effects have the same label font, a waterfall needs one
        ''' label series for both.
        ''' </summary>
        Public ReadOnly Property UseSameFontForPositiveAndNegativeEffects As Boolean
            Get
                If WaterfallPositiveLabelFont Is Nothing Then Return WaterfallNegativeLabelFont Is Nothing
                Return WaterfallPositiveLabelFont.IsEqualTo(WaterfallNegativeLabelFont)
            End Get
        End Property
    End Class
End Namespace
