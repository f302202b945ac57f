' Carries a chart style in a form Newtonsoft.Json can write and read back, as an immutable
' snapshot of the domain ChartStyle. CreateFrom copies a ChartStyle into a new instance and turns
' each nested part into its own DTO through that type's CreateFrom. Newtonsoft then serializes the
' read-only properties. On reading, the JsonConstructor-marked constructor receives every value,
' and ToChartStyle rebuilds a fresh ChartStyle by calling the matching To... method on each nested
' DTO. Interop enum values such as legend position, color indexes and title position are stored as
' their names.
Imports LorviLin.Engine.Excel.Charts.SmartFormat
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Common.Attributes
Imports LorviLin.Common.Extensions
Imports Newtonsoft.Json
Imports Microsoft.Office.Interop.Excel

Namespace Excel.MiseEnPage.DTO

    ''' <summary>
    ''' Every property is read-only, so the constructor is the only way values enter an instance. To
    ''' change a stored style, build a new DTO, for example with CreateFrom on an edited ChartStyle.
    ''' </summary>
    <Serializable>
    <SerializedIn("StyleLibraryPersistence")>
    Public Class ChartStyleDTO

        Public ReadOnly Property CustomColors As ColorListDTO
        ''' <summary>
        ''' FontDefaut is used as it stands by the JSON key, the constructor parameter and the
        ''' ChartStyle member. Renaming one of them breaks the round trip for that value.
        ''' </summary>
        Public ReadOnly Property FontDefaut As String
        Public ReadOnly Property FontDefaultSize As Single

#Region "Legend"
        Public ReadOnly Property HasLegend As ChartElements.ChartElementVisibility
        ''' <summary>
        ''' StringEnumConverter writes the enum member name instead of its number and accepts that
        ''' name when reading back. The Has... visibility properties carry no such attribute, so
        ''' they get Newtonsoft's default handling.
        ''' </summary>
        <JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property LegendPosition As XlLegendPosition
        Public ReadOnly Property LegendFont As RngFontDTO
        Public ReadOnly Property LegendBorder As RngBorderItemDTO
        ''' <summary>
        ''' Nothing is carried unchanged to and from ChartStyle.LegendBackground; this class
        ''' supplies no default.
        ''' </summary>
        Public ReadOnly Property LegendBackground As Integer?
        <JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property LegendColorIndex As XlColorIndex
        Public ReadOnly Property LegendFillVisibility As ShapeVisibilityDTO
        Public ReadOnly Property LegendLineVisibility As ShapeVisibilityDTO

#End Region

#Region "All Chart Axis"
        ''' <summary>
        ''' Each Has... flag is stored and copied separately from the style it sits beside.
        ''' ToChartStyle transfers both regardless of each other, so a hidden element can still
        ''' carry a style.
        ''' </summary>
        Public ReadOnly Property HasCategoryAxis As ChartElements.ChartElementVisibility
        Public ReadOnly Property CategoryAxisStyle As AxisStyleDTO
        Public ReadOnly Property HasValueAxis As ChartElements.ChartElementVisibility
        Public ReadOnly Property ValueAxisStyle As AxisStyleDTO
#End Region

#Region "Axis Title"
        Public ReadOnly Property HasCategoryAxisTitle As ChartElements.ChartElementVisibility
        Public ReadOnly Property CategoryAxisTitleStyle As ChartLabelStyleDTO
        Public ReadOnly Property HasValueAxisTitle As ChartElements.ChartElementVisibility
        Public ReadOnly Property ValueAxisTitleStyle As ChartLabelStyleDTO
        Public ReadOnly Property AxisTitleFont As RngFontDTO
        ''' <summary>
        ''' Generic ticks font for the Excel chart
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property TicksFont As RngFontDTO
#End Region

#Region "Chart Title"
        Public ReadOnly Property HasChartTitle As ChartElements.ChartElementVisibility
        Public ReadOnly Property ChartTitleFont As RngFontDTO
        Public ReadOnly Property ChartTitleBorder As RngBorderItemDTO
        ''' <summary>
        ''' Like LegendBackground, this nullable Integer is copied as it is. ChartTitleColorIndex
        ''' below is a separate XlColorIndex that is stored by name.
        ''' </summary>
        Public ReadOnly Property ChartTitleBackground As Integer?
        <JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property ChartTitleColorIndex As XlColorIndex
        Public ReadOnly Property ChartTitleFillVisibility As ShapeVisibilityDTO
        Public ReadOnly Property ChartTitleLineVisibility As ShapeVisibilityDTO
        <JsonConverter(GetType(Converters.StringEnumConverter))>
        Public ReadOnly Property ChartTitlePosition As XlChartElementPosition
        ''' <summary>
        ''' Plain Doubles with no range check here. Top and left share a type, so swapping them in
        ''' CreateFrom's positional argument list would still compile.
        ''' </summary>
        Public ReadOnly Property ChartTitleTopPosition As Double
        Public ReadOnly Property ChartTitleLeftPosition As Double
#End Region

#Region "Border & Gridlines"
        Public ReadOnly Property Outline As RngBorderItemDTO
        Public ReadOnly Property HasMajorCategoryGridlines As ChartElements.ChartElementVisibility
        Public ReadOnly Property HasMajorValueGridlines As ChartElements.ChartElementVisibility
        Public ReadOnly Property HasMinorCategoryGridlines As ChartElements.ChartElementVisibility
        Public ReadOnly Property HasMinorValueGridlines As ChartElements.ChartElementVisibility

        ''' <summary>
        ''' Keyed by axis type. ToChartStyle and ToGridLineStyleDtos each build a new dictionary
        ''' with the same keys and convert only the values.
        ''' </summary>
        Public ReadOnly Property MajorGridlines As Dictionary(Of XlAxisType, GridLineStyleDTO)
        Public ReadOnly Property MinorGridlines As Dictionary(Of XlAxisType, GridLineStyleDTO)
#End Region
        ''''''''''''''''''''''''''' MISE EN PAGE '''''''''''''''''''''''''''
        Public ReadOnly Property RegularSeriesOverlap As Integer?

        ''' <summary>
        ''' The RegularSeriesOverlap just above maps to ChartStyle.RegularChartSeriesOverlap, while
        ''' its JSON key keeps the shorter property name.
        ''' </summary>
        Public ReadOnly Property RegularChartGapWidth As Integer?
        Public ReadOnly Property WaterfallChartSeriesOverlap As Integer?
        Public ReadOnly Property WaterfallChartGapWidth As Integer?

        ''' <summary>
        ''' The = Nothing initializer is always replaced by the constructor's assignment, so the
        ''' list reaching ToChartStyle is whatever was passed in, Nothing included.
        ''' </summary>
        Public ReadOnly Property SerieStyles As List(Of SeriesStyleJsonDTO) = Nothing

        ''''''' Génération des graphiques WATERFALL '''''''
        ''' <summary>
        ''' Waterfall Chart result (Last Bar) data labels font settings
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property WaterfallResultLabelFont As RngFontDTO

        ''' <summary>
        ''' Waterfall Chart positive data labels font settings
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property WaterfallPositiveLabelFont As RngFontDTO

        ''' <summary>
        ''' Waterfall Chart negative data labels font settings
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property WaterfallNegativeLabelFont As RngFontDTO

        Public ReadOnly Property DisplayWaterfallLabelsAboveAndBelowBars As Boolean

        ' PlotArea border settings
        Public ReadOnly Property PlotAreaBorder As BorderStyleDTO

        ''' <summary>
        ''' Newtonsoft matches JSON properties to these parameters by name, ignoring case, because
        ''' the read-only properties cannot be set after construction. A parameter renamed away from
        ''' its property makes that value deserialize as its type's default. CreateFrom calls this
        ''' constructor positionally, so the parameter order is part of its contract too. No
        ''' argument is validated here; each is stored as given.
        ''' </summary>
        <JsonConstructor>
        Public Sub New(customColors As ColorListDTO, fontDefaut As String, fontDefaultSize As Single, hasLegend As ChartElements.ChartElementVisibility,
                       legendPosition As XlLegendPosition, legendFont As RngFontDTO, legendBorder As RngBorderItemDTO, legendBackground As Integer?,
                       legendColorIndex As XlColorIndex, legendFillVisibility As ShapeVisibilityDTO, legendLineVisibility As ShapeVisibilityDTO,
                       hasCategoryAxis As ChartElements.ChartElementVisibility, categoryAxisStyle As AxisStyleDTO, hasValueAxis As ChartElements.ChartElementVisibility,
                       valueAxisStyle As AxisStyleDTO, hasCategoryAxisTitle As ChartElements.ChartElementVisibility, categoryAxisTitleStyle As ChartLabelStyleDTO,
                       hasValueAxisTitle As ChartElements.ChartElementVisibility, valueAxisTitleStyle As ChartLabelStyleDTO, axisTitleFont As RngFontDTO,
                       ticksFont As RngFontDTO, hasChartTitle As ChartElements.ChartElementVisibility, chartTitleFont As RngFontDTO,
                       chartTitleBorder As RngBorderItemDTO, chartTitleBackground As Integer?, chartTitleColorIndex As XlColorIndex,
                       chartTitleFillVisibility As ShapeVisibilityDTO, chartTitleLineVisibility As ShapeVisibilityDTO,
                       chartTitlePosition As XlChartElementPosition, chartTitleTopPosition As Double, chartTitleLeftPosition As Double,
                       outline As RngBorderItemDTO,
                       hasMajorCategoryGridlines As ChartElements.ChartElementVisibility, hasMajorValueGridlines As ChartElements.ChartElementVisibility, majorGridlines As Dictionary(Of XlAxisType, GridLineStyleDTO),
                       hasMinorCategoryGridlines As ChartElements.ChartElementVisibility, hasMinorValueGridlines As ChartElements.ChartElementVisibility, minorGridlines As Dictionary(Of XlAxisType, GridLineStyleDTO),
                       regularSeriesOverlap As Integer?, regularChartGapWidth As Integer?, waterfallChartSeriesOverlap As Integer?, waterfallChartGapWidth As Integer?,
                       serieStyles As List(Of SeriesStyleJsonDTO), waterfallResultLabelFont As RngFontDTO, waterfallPositiveLabelFont As RngFontDTO,
                       waterfallNegativeLabelFont As RngFontDTO, displayWaterfallLabelsAboveAndBelowBars As Boolean, plotAreaBorder As BorderStyleDTO)
            ' The assignments are grouped differently from the parameter list, but each one is
            ' independent, so their order has no effect.
            Me.CustomColors = customColors
            Me.FontDefaut = fontDefaut
            Me.FontDefaultSize = fontDefaultSize

            Me.LegendPosition = legendPosition
            Me.LegendFont = legendFont
            Me.LegendBorder = legendBorder
            Me.LegendBackground = legendBackground
            Me.LegendColorIndex = legendColorIndex
            Me.LegendFillVisibility = legendFillVisibility
            Me.LegendLineVisibility = legendLineVisibility

            Me.CategoryAxisStyle = categoryAxisStyle
            Me.ValueAxisStyle = valueAxisStyle
            Me.CategoryAxisTitleStyle = categoryAxisTitleStyle
            Me.ValueAxisTitleStyle = valueAxisTitleStyle
            Me.AxisTitleFont = axisTitleFont
            Me.TicksFont = ticksFont

            Me.ChartTitleFont = chartTitleFont
            Me.ChartTitleBorder = chartTitleBorder
            Me.ChartTitleBackground = chartTitleBackground
            Me.ChartTitleColorIndex = chartTitleColorIndex
            Me.ChartTitleFillVisibility = chartTitleFillVisibility
            Me.ChartTitleLineVisibility = chartTitleLineVisibility
            Me.ChartTitlePosition = chartTitlePosition
            Me.ChartTitleTopPosition = chartTitleTopPosition
            Me.ChartTitleLeftPosition = chartTitleLeftPosition

            Me.Outline = outline
            Me.MajorGridlines = majorGridlines
            Me.MinorGridlines = minorGridlines

            Me.RegularSeriesOverlap = regularSeriesOverlap
            Me.RegularChartGapWidth = regularChartGapWidth
            Me.WaterfallChartSeriesOverlap = waterfallChartSeriesOverlap
            Me.WaterfallChartGapWidth = waterfallChartGapWidth
            Me.SerieStyles = serieStyles
            Me.WaterfallResultLabelFont = waterfallResultLabelFont
            Me.WaterfallPositiveLabelFont = waterfallPositiveLabelFont
            Me.WaterfallNegativeLabelFont = waterfallNegativeLabelFont
            Me.DisplayWaterfallLabelsAboveAndBelowBars = displayWaterfallLabelsAboveAndBelowBars

            Me.HasLegend = hasLegend
            Me.HasCategoryAxis = hasCategoryAxis
            Me.HasValueAxis = hasValueAxis
            Me.HasCategoryAxisTitle = hasCategoryAxisTitle
            Me.HasValueAxisTitle = hasValueAxisTitle
            Me.HasChartTitle = hasChartTitle

            Me.HasMajorCategoryGridlines = hasMajorCategoryGridlines
            Me.HasMajorValueGridlines = hasMajorValueGridlines
            Me.HasMinorCategoryGridlines = hasMinorCategoryGridlines
            Me.HasMinorValueGridlines = hasMinorValueGridlines

            Me.PlotAreaBorder = plotAreaBorder
        End Sub

        ''' <summary>
        ''' Builds a new ChartStyle from this snapshot. Nested DTOs are read through ?., so a
        ''' missing part becomes Nothing in the result instead of raising an error. Enums, Doubles,
        ''' the Boolean and the nullable integers are copied directly.
        ''' </summary>
        Public Function ToChartStyle() As ChartStyle

            Dim chartFormat As New ChartStyle
            ' Unlike the other nested parts, CustomColors has no ?. guard, so ToChartStyle
            ' requires it to be set.
            chartFormat.CustomColors = CustomColors.ToColorList()
            chartFormat.FontDefaut = Me.FontDefaut
            chartFormat.FontDefaultSize = Me.FontDefaultSize
            chartFormat.LegendPosition = Me.LegendPosition
            chartFormat.LegendFont = Me.LegendFont?.ToRngFont()
            chartFormat.LegendBorder = Me.LegendBorder?.ToRngBorderItem()
            chartFormat.LegendBackground = Me.LegendBackground
            chartFormat.LegendColorIndex = Me.LegendColorIndex
            chartFormat.LegendFillVisibility = Me.LegendFillVisibility?.ToShapeVisibility()
            chartFormat.LegendLineVisibility = Me.LegendLineVisibility?.ToShapeVisibility()
            chartFormat.CategoryAxisStyle = Me.CategoryAxisStyle?.ToAxisStyle()
            chartFormat.ValueAxisStyle = Me.ValueAxisStyle?.ToAxisStyle()
            chartFormat.CategoryAxisTitleStyle = Me.CategoryAxisTitleStyle?.ToChartLabelStyle()
            chartFormat.ValueAxisTitleStyle = Me.ValueAxisTitleStyle?.ToChartLabelStyle()
            chartFormat.AxisTitleFont = Me.AxisTitleFont?.ToRngFont()
            chartFormat.TicksFont = Me.TicksFont?.ToRngFont()

            chartFormat.ChartTitleFont = Me.ChartTitleFont?.ToRngFont()
            chartFormat.ChartTitleBorder = Me.ChartTitleBorder?.ToRngBorderItem()
            chartFormat.ChartTitleBackground = Me.ChartTitleBackground
            chartFormat.ChartTitleColorIndex = Me.ChartTitleColorIndex
            chartFormat.ChartTitleFillVisibility = Me.ChartTitleFillVisibility?.ToShapeVisibility()
            chartFormat.ChartTitleLineVisibility = Me.ChartTitleLineVisibility?.ToShapeVisibility()
            chartFormat.ChartTitlePosition = Me.ChartTitlePosition
            chartFormat.ChartTitleTopPosition = Me.ChartTitleTopPosition
            chartFormat.ChartTitleLeftPosition = Me.ChartTitleLeftPosition

            chartFormat.Outline = Me.Outline?.ToRngBorderItem()
            ' A Nothing dictionary stays Nothing. Otherwise ToDictionary builds a new one with the
            ' same axis-type keys and converts each value, keeping Nothing values as Nothing. For
            ' example, {xlValue: style} becomes {xlValue: style.ToGridLineStyle()}.
            chartFormat.MajorGridlines = Me.MajorGridlines?.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value?.ToGridLineStyle())
            chartFormat.MinorGridlines = Me.MinorGridlines?.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value?.ToGridLineStyle())

            ' RegularSeriesOverlap here feeds RegularChartSeriesOverlap on ChartStyle, and
            ' CreateFrom reads it back from that same member.
            chartFormat.RegularChartSeriesOverlap = Me.RegularSeriesOverlap
            chartFormat.RegularChartGapWidth = Me.RegularChartGapWidth
            chartFormat.WaterfallChartGapWidth = Me.WaterfallChartGapWidth
            chartFormat.WaterfallChartSeriesOverlap = Me.WaterfallChartSeriesOverlap
            ' A Nothing list stays Nothing. Otherwise every element is converted in order and a
            ' Nothing element becomes a Nothing entry, so three entries in give three entries out.
            chartFormat.SerieStyles = Me.SerieStyles?.Select(Function(s) s?.ToSeriesStyle()).ToList()
            chartFormat.WaterfallResultLabelFont = Me.WaterfallResultLabelFont?.ToRngFont()
            chartFormat.WaterfallPositiveLabelFont = Me.WaterfallPositiveLabelFont?.ToRngFont()
            chartFormat.WaterfallNegativeLabelFont = Me.WaterfallNegativeLabelFont?.ToRngFont()
            chartFormat.DisplayWaterfallLabelsAboveAndBelowBars = Me.DisplayWaterfallLabelsAboveAndBelowBars

            chartFormat.HasLegend = Me.HasLegend
            chartFormat.HasCategoryAxis = Me.HasCategoryAxis
            chartFormat.HasValueAxis = Me.HasValueAxis
            chartFormat.HasCategoryAxisTitle = Me.HasCategoryAxisTitle
            chartFormat.HasValueAxisTitle = Me.HasValueAxisTitle
            chartFormat.HasChartTitle = Me.HasChartTitle
            chartFormat.HasMajorCategoryGridlines = Me.HasMajorCategoryGridlines
            chartFormat.HasMajorValueGridlines = Me.HasMajorValueGridlines
            chartFormat.HasMinorCategoryGridlines = Me.HasMinorCategoryGridlines
            chartFormat.HasMinorValueGridlines = Me.HasMinorValueGridlines

            ' PlotAreaBorder is assigned without any conversion call, and CreateFrom passes it
            ' back the same way. Unlike the other nested parts, it is not turned into a separately
            ' built object on either side.
            chartFormat.PlotAreaBorder = Me.PlotAreaBorder

            Return chartFormat
        End Function

        ''' <summary>
        ''' Snapshots a ChartStyle into a new DTO. chartFormat itself must not be Nothing, since its
        ''' members are read directly. Each nested part is converted through its DTO type's
        ''' CreateFrom; series styles and gridline dictionaries go through the two helpers below.
        ''' </summary>
        Public Shared Function CreateFrom(chartFormat As ChartStyle) As ChartStyleDTO
            ' Arguments are positional and must follow the constructor's parameter order. Many
            ' neighbours share a type: the Has... flags, the four overlap and gap-width values,
            ' and the title top and left positions. A swap among them would compile and store the
            ' wrong value without error. The gridline groups run flag, flag, dictionary for major
            ' and then minor, matching the constructor rather than the property declarations.
            Return New ChartStyleDTO(ColorListDTO.CreateFrom(chartFormat.CustomColors), chartFormat.FontDefaut, chartFormat.FontDefaultSize,
                                    chartFormat.HasLegend,
                                     chartFormat.LegendPosition, RngFontDTO.CreateFrom(chartFormat.LegendFont), RngBorderItemDTO.CreateFrom(chartFormat.LegendBorder),
                                     chartFormat.LegendBackground, chartFormat.LegendColorIndex, ShapeVisibilityDTO.CreateFrom(chartFormat.LegendFillVisibility),
                                     ShapeVisibilityDTO.CreateFrom(chartFormat.LegendLineVisibility),
                                     chartFormat.HasCategoryAxis, AxisStyleDTO.CreateFrom(chartFormat.CategoryAxisStyle),
                                     chartFormat.HasValueAxis, AxisStyleDTO.CreateFrom(chartFormat.ValueAxisStyle),
                                     chartFormat.HasCategoryAxisTitle, ChartLabelStyleDTO.CreateFrom(chartFormat.CategoryAxisTitleStyle),
                                     chartFormat.HasValueAxisTitle, ChartLabelStyleDTO.CreateFrom(chartFormat.ValueAxisTitleStyle),
                                     RngFontDTO.CreateFrom(chartFormat.AxisTitleFont), RngFontDTO.CreateFrom(chartFormat.TicksFont),
                                     chartFormat.HasChartTitle, RngFontDTO.CreateFrom(chartFormat.ChartTitleFont), RngBorderItemDTO.CreateFrom(chartFormat.ChartTitleBorder),
                                     chartFormat.ChartTitleBackground, chartFormat.ChartTitleColorIndex, ShapeVisibilityDTO.CreateFrom(chartFormat.ChartTitleFillVisibility),
                                     ShapeVisibilityDTO.CreateFrom(chartFormat.ChartTitleLineVisibility),
                                     chartFormat.ChartTitlePosition, chartFormat.ChartTitleTopPosition, chartFormat.ChartTitleLeftPosition,
                                     RngBorderItemDTO.CreateFrom(chartFormat.Outline),
                                     chartFormat.HasMajorCategoryGridlines, chartFormat.HasMajorValueGridlines, ToGridLineStyleDtos(chartFormat.MajorGridlines),
                                     chartFormat.HasMinorCategoryGridlines, chartFormat.HasMinorValueGridlines, ToGridLineStyleDtos(chartFormat.MinorGridlines),
                                     chartFormat.RegularChartSeriesOverlap, chartFormat.RegularChartGapWidth, chartFormat.WaterfallChartSeriesOverlap, chartFormat.WaterfallChartGapWidth,
                                     ToSeriesStyleJsonDtos(chartFormat.SerieStyles), RngFontDTO.CreateFrom(chartFormat.WaterfallResultLabelFont),
                                     RngFontDTO.CreateFrom(chartFormat.WaterfallPositiveLabelFont), RngFontDTO.CreateFrom(chartFormat.WaterfallNegativeLabelFont),
                                     chartFormat.DisplayWaterfallLabelsAboveAndBelowBars, chartFormat.PlotAreaBorder)
        End Function

        ''' <summary>
        ''' Converts each SeriesStyle with SeriesStyleJsonDTO.CreateFrom, keeping their order. When
        ''' seriesStyles is Nothing, ?. makes the Select result Nothing. ToSaferList is still called
        ''' on it, because Visual Basic allows an extension method call on a Nothing receiver.
        ''' </summary>
        Private Shared Function ToSeriesStyleJsonDtos(seriesStyles As List(Of SeriesStyle)) As List(Of SeriesStyleJsonDTO)
            Dim seriesStyleDtos As IEnumerable(Of SeriesStyleJsonDTO) = seriesStyles?.Select(Function(seriesStyle) SeriesStyleJsonDTO.CreateFrom(seriesStyle))
            ' Select is deferred, so the CreateFrom calls run only when ToSaferList enumerates the
            ' sequence.
            Return seriesStyleDtos.ToSaferList()
        End Function

        Private Shared Function ToGridLineStyleDtos(lineStyles As Dictionary(Of XlAxisType, GridLineStyle)) As Dictionary(Of XlAxisType, GridLineStyleDTO)
            ' Builds a dictionary with the same XlAxisType keys and converts each GridLineStyle
            ' with GridLineStyleDTO.CreateFrom. ToSaferDictionary is called directly on lineStyles
            ' with no ?. guard, so its own handling decides what a Nothing input gives.
            Return lineStyles.ToSaferDictionary(Function(gridLineStyle) gridLineStyle.Key, Function(gridLineStyle) GridLineStyleDTO.CreateFrom(gridLineStyle.Value))
        End Function

    End Class
End Namespace
