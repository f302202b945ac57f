' Applies the active style library's chart format to Excel charts, and cycles fonts and borders on
' single chart parts. Whole-chart formatting runs FormatChart, which colors the chart area, the
' plot area and each series or pie point from the style's custom colors, then runs a list of style
' appliers. AutoSmartFormatChart first adds or deletes chart elements, while
' SmartFormatChartIfTypeSupported first turns away unsupported charts. The font and border helpers
' map a selected chart part, by its COM type name, to its Font, Border or ChartFormat, and fall
' back to late binding for other types. The point and series color setters swallow exceptions, so
' parts lacking a property are skipped.
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ExcelToolbox.Charts.SmartFormat
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Xl = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts

    ''' <summary>
    ''' Holds only Shared members and no fields; each formatting call reads the active style again
    ''' from StyleLibrary.
    ''' </summary>
    Public Class ChartFormatter

        ''' <summary>
        ''' Checks support before formatting: an unsupported chart gets an information message box
        ''' and a log entry, and is left unformatted.
        ''' </summary>
        Friend Shared Sub SmartFormatChartIfTypeSupported(chart As Xl.Chart)
            If Not IsChartSupported(chart) Then
                ChartNotCompatibleMsgBox()
                Log.Info("Chart not compatible with Smart Format")
                Return
            End If

            FormatChart(chart)
        End Sub

        ''' <summary>
        ''' Does no support check, unlike SmartFormatChartIfTypeSupported; elements are added or
        ''' deleted first, so FormatChart then runs on the resulting set of elements.
        ''' </summary>
        Friend Shared Sub AutoSmartFormatChart(chart As Xl.Chart)
            AddOrDeleteChartElements(chart)
            FormatChart(chart)
        End Sub

        Friend Shared Function IsChartSupported(chart As Xl.Chart) As Boolean
            ' Charts are refused if their chart type, compared as an integer, is in this list, or
            ' if they carry the LorviLin chart marker.
            Dim unsupportedChartTypes As New List(Of Integer) From {117, 118, 119, 120, 121, 123, 140}
            Return Not unsupportedChartTypes.Contains(CInt(chart.ChartType)) AndAlso Not ChartTypeMarker.IsLorviLinChart(chart)
        End Function

        Friend Shared Sub ChartNotCompatibleMsgBox()
            ' Information style plus MsgBoxSetForeground brings the box to the front.
            UserDialog.ShowMsgBox(Messages.Instance.CustomCharts.NoSmartFormatOnSpecialChart,
                                  MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground,
                                  Messages.Instance.Common.TitleActionImpossible)
        End Sub

        Private Shared Sub AddOrDeleteChartElements(chart As Xl.Chart)
            ' Uses the same style lookup as FormatChart; the element applier works from this chart
            ' format to add or delete elements.
            Dim chartStyle As ChartStyle = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat
            Excel.Charts.SmartFormat.ChartElementsApplier.ApplyAllChartElements(chart, chartStyle)
        End Sub

        ''' <summary>
        ''' Formats in this order: chart area, then plot area (whose fill can fall back to the chart
        ''' area color), then series colors, then the applier list in FormatOptions.
        ''' </summary>
        Friend Shared Sub FormatChart(chart As Xl.Chart)
            Dim chartStyle As ChartStyle = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat

            FormatChartArea(chart, chartStyle)
            FormatPlotArea(chart, chartStyle)
            FormatSeriesColors(chart, chartStyle)
            FormatOptions(chart, chartStyle)
        End Sub

        Private Shared Sub FormatChartArea(chart As Xl.Chart, chartStyle As ChartStyle)
            ' The chart area fill is always set; the outline is changed only when the style
            ' defines one, otherwise the existing border stays.
            chart.ChartArea.Interior.Color = chartStyle.CustomColors.ChartArea

            If chartStyle.Outline IsNot Nothing Then
                chartStyle.Outline.ApplyToChartPart(chart.ChartArea.Border)
            End If

            chart.ChartArea.Font.Name = chartStyle.FontDefaut
            chart.ChartArea.Font.Size = chartStyle.FontDefaultSize
        End Sub

        Private Shared Sub FormatPlotArea(chart As Xl.Chart, chartStyle As ChartStyle)
            ' CustomColors.PlotArea may be Nothing, and If() then uses the chart area color, so a
            ' style with only ChartArea set fills both areas alike.
            chart.PlotArea.Interior.Color = If(chartStyle.CustomColors.PlotArea, chartStyle.CustomColors.ChartArea)
            Dim plotAreaWrapper As New PlotAreaWrapper(chart.PlotArea)
            ' With no PlotAreaBorder in the style, the plot border is removed, whereas a missing
            ' Outline leaves the chart area border untouched.
            If chartStyle.PlotAreaBorder Is Nothing Then
                chart.PlotArea.Border.LineStyle = XlLineStyle.xlLineStyleNone
            Else
                chartStyle.PlotAreaBorder.ApplyTo(plotAreaWrapper)
            End If
        End Sub

        Private Shared Sub FormatSeriesColors(chart As Xl.Chart, chartStyle As ChartStyle)
            Dim series As SeriesCollection = chart.SeriesCollection()

            ' i counts every series, pie and doughnut ones included, so a series' palette index is
            ' its position in the collection: with a pie series first and a line series second,
            ' the line takes CustomColors(1).
            Dim i As Integer = 0
            For Each serie As Series In series
                Select Case serie.ChartType
                    ' Doughnut and 3D pie series pass applyBorder True, so after the outline is
                    ' hidden each point border is still colored when NeedToSetColor allows it; the
                    ' flat pie types in the next Case get fill and markers only.
                    Case XlChartType.xlDoughnut, XlChartType.xlDoughnutExploded, XlChartType.xl3DPie, XlChartType.xl3DPieExploded
                        ApplyFormatOnSeriePoints(serie, chartStyle, True)
                    Case XlChartType.xlPie, XlChartType.xlPieOfPie, XlChartType.xlPieExploded, XlChartType.xlBarOfPie
                        ApplyFormatOnSeriePoints(serie, chartStyle, False)
                    Case Else
                        ' All other series use one palette color for fill, border, markers, leader
                        ' lines and error bars.
                        Dim newColor As Integer = chartStyle.CustomColors(i)
                        FormatSeriesInteriorAndBorder(serie, newColor)
                        FormatSeriesMarker(serie, newColor)
                        FormatLeaderLinesAndErrorBars(serie, newColor)
                End Select

                i += 1
            Next
        End Sub

        ''' <summary>
        ''' The index restarts at 0 for every pie-like series, so two such series in one chart color
        ''' their points with the same color sequence.
        ''' </summary>
        Private Shared Sub ApplyFormatOnSeriePoints(series As Series, chartStyle As ChartStyle, applyBorder As Boolean)
            Dim points As Points = series.Points()
            Dim cpLibIndex As Integer = 0
            For Each point As Xl.Point In points
                Dim newColor As Integer = chartStyle.CustomColors(cpLibIndex)
                FormatPointInteriorThenRemoveOutline(point, newColor)

                If applyBorder Then
                    FormatPointBorder(point, newColor)
                End If

                ' Point markers are colored too, each guarded by the marker overload of
                ' NeedToSetColor.
                FormatPointMarker(point, newColor)

                cpLibIndex += 1
            Next
        End Sub


        ''' <summary>
        ''' Appliers run in list order, and each one runs only when its ShouldBeApplied accepts the
        ''' chart style.
        ''' </summary>
        Private Shared Sub FormatOptions(chart As Xl.Chart, chartStyle As ChartStyle)
            Dim applierList As New List(Of IStyleApplier) From {
                New AxesApplier,
                New ChartAxisTitleApplier,
                New LegendApplier,
                New ChartTitleApplier,
                New Excel.Charts.SmartFormat.RegularChartGroupApplier,
                New Excel.Charts.SmartFormat.WaterfallChartGroupApplier,
                New SeriesApplier,
                New GridLineApplier
            }

            applierList.Where(Function(applier) applier.ShouldBeApplied(chartStyle)).ForEach(
                Sub(applier)
                    ' A failing applier is logged with its type name and swallowed, so the
                    ' remaining appliers in the list still run.
                    Try
                        applier.ApplyStyle(chart, chartStyle)
                    Catch ex As Exception
                        Log.Error($"{NameOf(ChartFormatter)}: {applier.GetType().Name} threw an exception.", ex)
                    End Try
                End Sub)
        End Sub

        ''' <summary>
        ''' The attribute marks this helper as non-user code for the debugger; the empty Catch skips
        ''' points whose border cannot be read or set.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Sub FormatPointBorder(point As Xl.Point, newColor As Integer)
            Try
                If NeedToSetColor(point.Border) Then
                    point.Border.Color = newColor
                End If
            Catch
            End Try
        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub FormatPointInteriorThenRemoveOutline(point As Xl.Point, newColor As Integer)
            ' Both assignments share one Try, so if setting the fill throws, the outline is not
            ' hidden either.
            Try
                point.Interior.Color = newColor

                point.Format.Line.Visible = MsoTriState.msoFalse
            Catch
            End Try
        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub FormatPointMarker(point As Xl.Point, color As Integer)
            ' Foreground and background marker colors sit in separate Try blocks, so a failure on
            ' one still lets the other be set.
            Try
                If NeedToSetColor(point.MarkerStyle, point.MarkerForegroundColor) Then
                    point.MarkerForegroundColor = color
                End If
            Catch
            End Try
            Try
                If NeedToSetColor(point.MarkerStyle, point.MarkerBackgroundColor) Then
                    point.MarkerBackgroundColor = color
                End If
            Catch
            End Try
        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub FormatSeriesInteriorAndBorder(series As Series, newColor As Integer)
            ' Separate Try blocks let the border be colored even when setting the interior throws.
            Try
                series.Interior.Color = newColor
            Catch
            End Try
            Try
                If NeedToSetColor(series.Border) Then
                    series.Border.Color = newColor
                End If
            Catch
            End Try
        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub FormatSeriesMarker(series As Series, color As Integer)
            Try
                If NeedToSetColor(series.MarkerStyle, series.MarkerForegroundColor) Then
                    series.MarkerForegroundColor = color
                End If
            Catch
            End Try
            Try
                If NeedToSetColor(series.MarkerStyle, series.MarkerBackgroundColor) Then
                    series.MarkerBackgroundColor = color
                End If
            Catch
            End Try
        End Sub

        <DebuggerNonUserCode>
        Private Shared Sub FormatLeaderLinesAndErrorBars(series As Series, newColor As Integer)
            ' Leader lines and error bars are tried independently; an exception from either access
            ' is swallowed and the other is still attempted.
            Try
                series.LeaderLines.Border.Color = newColor
            Catch
            End Try
            Try
                series.ErrorBars.Border.Color = newColor
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Recolors a border only when it is drawn: xlNone always gives False, any other explicit
        ''' line style gives True, and xlAutomatic gives True only when CInt(border.Color) is zero
        ''' or more. For example, an automatic line with Color -1 gives False and the border is left
        ''' unchanged.
        ''' </summary>
        Private Shared Function NeedToSetColor(border As Border) As Boolean
            Return CInt(border.LineStyle) <> Xl.Constants.xlNone AndAlso
                   (CInt(border.LineStyle) <> Xl.Constants.xlAutomatic OrElse CInt(border.Color) >= 0)
        End Function

        ''' <summary>
        ''' Marker counterpart: no marker gives False, an automatic marker always gives True
        ''' whatever the color, and any other marker style needs a color of zero or more, so
        ''' xlMarkerStyleCircle with color -1 gives False.
        ''' </summary>
        Private Shared Function NeedToSetColor(markerStyle As XlMarkerStyle, color As Integer) As Boolean
            Return markerStyle <> XlMarkerStyle.xlMarkerStyleNone AndAlso
                   (markerStyle = XlMarkerStyle.xlMarkerStyleAutomatic OrElse color >= 0)
        End Function

#Region "Font"

        ''' <summary>
        ''' Applies default font to the chart part in the setting's style
        ''' </summary>
        ''' <param name="selection">Chart part, can be a select Chartobject with no chart part selected, a legend, a data label, a point...</param>
        Friend Shared Sub ApplyDefaultFontToChartPart(selection As Object)
            ' Takes the default font from RngFont and applies it to the resolved chart font;
            ' unknown part types go through the same late-bound fallback as the other font
            ' methods.
            Dim font As RngFont = RngFont.GetDefaultFont()
            font.ApplyFormatToChartFont(GetChartFont(selection))
        End Sub

        ''' <summary>
        ''' Apply the passed font to the chart part
        ''' </summary>
        ''' <param name="selection">Chart part, can be a select Chartobject with no chart part selected, a legend, a data label, a point...</param>
        Friend Shared Sub ApplyFontToChartPart(selection As Object, rngFormatItem As RngFormatItem)
            ' DirectCast requires the item to be an RngFont; any other RngFormatItem throws
            ' InvalidCastException before the chart is touched.
            Dim font As RngFont = DirectCast(rngFormatItem, RngFont)
            Dim chartFont As Xl.Font = GetChartFont(selection)
            font.ApplyFormatToChartFont(chartFont)
        End Sub

        ''' <summary>
        ''' Rotate font from the setting's style that is detected on the chart part
        ''' </summary>
        ''' <param name="selection">Chart part, can be a select Chartobject with no chart part selected, a point...</param>
        Friend Shared Function ApplyFontToChartPart(selection As Object) As RngFont
            ' Cycles through the active style's fonts. It finds the first font already present on
            ' the part, applies the font after it, and returns the detected font, not the one
            ' applied.
            Dim chartFont As Xl.Font = GetChartFont(selection)
            Dim fonts As IList(Of RngFont) = StyleLibrary _
                    .GetActiveStyle().GetFonts().Cast(Of RngFont)().ToList()
            For fontIndex As Integer = 0 To fonts.Count - 1
                Dim currentFont As RngFont = fonts(fontIndex)
                If currentFont.FormatDetectedOnChartFont(chartFont) Then
                    ' Mod wraps the last font back to the first: with three fonts and a part
                    ' showing index 2, nextFontIndex is (2 + 1) Mod 3 = 0.
                    Dim nextFontIndex As Integer = (fontIndex + 1) Mod fonts.Count
                    Dim nextFont As RngFont = fonts(nextFontIndex)
                    nextFont.ApplyFormatToChartFont(chartFont)
                    Return currentFont
                End If
            Next

            ' When no style font matches, the first font is applied and returned; this needs at
            ' least one font, since fonts(0) on an empty list throws.
            Dim style As RngFont = fonts(0)
            style.ApplyFormatToChartFont(chartFont)
            Return style
        End Function

        ''' <summary>
        ''' Gets a chart item's font object according to the object type
        ''' </summary>
        ''' <param name="selection">Chart part, can be a select chartobject with no chart part selected, a point...</param>
        ''' <returns>Font object</returns>
        Private Shared Function GetChartFont(selection As Object) As Xl.Font
            ' TypeName gives the COM type name of the interop object, which picks the matching
            ' cast; an Axis yields its tick label font rather than a font of its own.
            Select Case TypeName(selection)
                Case "ChartArea"
                    Dim selectedAreaChartArea As ChartArea = DirectCast(selection, ChartArea)
                    Return selectedAreaChartArea.Font

                Case "ChartTitle"
                    Dim selectedAreaChartTitle As ChartTitle = DirectCast(selection, ChartTitle)
                    Return selectedAreaChartTitle.Font

                Case "Legend"
                    Dim selectedAreaLegend As Legend = DirectCast(selection, Legend)
                    Return selectedAreaLegend.Font

                Case "DataTable"
                    Dim selectedAreaData As Xl.DataTable = DirectCast(selection, Xl.DataTable)
                    Return selectedAreaData.Font

                Case "AxisTitle"
                    Dim selectedAxisTitle As AxisTitle = DirectCast(selection, AxisTitle)
                    Return selectedAxisTitle.Font

                Case "Axis"
                    Dim selectedAreaAxis As Axis = DirectCast(selection, Axis)
                    Return selectedAreaAxis.TickLabels.Font

                Case "DataLabels"
                    Dim selectedAreaDataLabels As DataLabels = DirectCast(selection, DataLabels)
                    Return selectedAreaDataLabels.Font

                Case "DataLabel"
                    Dim selectedAreaDataLabel As DataLabel = DirectCast(selection, DataLabel)
                    Return selectedAreaDataLabel.Font

                ' Any other type is logged and then tried through late binding, which either
                ' returns the part's Font or throws an ErrorMessageException carrying a
                ' user-facing message.
                Case Else
                    Log.[Error]($"Trying to apply background color to an unexpected chart item type : {TypeName(selection)}")
                    Return TryGetFontWithLateBinding(selection)
            End Select
        End Function

        <DebuggerNonUserCode>
        Private Shared Function TryGetFontWithLateBinding(selection As Object) As Xl.Font
            Try
                ' selection.Font is late-bound member access on Object, resolved at run time; a
                ' missing member, or a result that is not an Xl.Font, ends in the Catch.
                Return DirectCast(selection.Font, Xl.Font)
            Catch ex As Exception
                Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.FontNotSupportedOnChartElement, ex)
            End Try
        End Function

#End Region

#Region "Borders"

        ''' <summary>
        ''' Apply default border to chart part
        ''' </summary>
        ''' <returns>Border style used to format the chart part</returns>
        Public Shared Function ApplyBordersToChartPart _
                (selection As Object) As LineStyle
            ' Cycles the part's border through the active style's chart border list. Example with
            ' styles A, B, C: a part showing A gets B and returns B; a part showing C has its
            ' border removed and returns Nothing; a part showing none of them gets A, which is
            ' returned.
            Dim chartPartBorder As Border = GetChartPartBorder(selection)
            Dim styleList As List(Of LineStyle) = StyleLibrary.GetActiveStyle().GetChartBorderList()

            ' Styles are tested in list order and the first one reporting FormatAlreadyApplied
            ' wins, so if two styles match the same border, the earlier one decides the next step.
            For i As Integer = 0 To styleList.Count - 1
                Dim borderStyle As RngBorderItem = StyleLibrary.GetActiveStyle().GetTopBorderStyle(styleList(i))
                If borderStyle.FormatAlreadyApplied(chartPartBorder) Then
                    Dim nextIndex As Integer = i + 1
                    If nextIndex < styleList.Count Then
                        Dim nextBorderStyle As RngBorderItem = StyleLibrary.GetActiveStyle(). _
                                    GetTopBorderStyle _
                                (styleList(nextIndex))
                        ApplyBorderStyleToChartPart(nextBorderStyle, selection)

                        Return styleList(nextIndex)
                    End If

                    ' After the last style the cycle goes to no border, which the caller sees as
                    ' Nothing instead of a LineStyle.
                    ApplyNoBorderToChartPart(selection)

                    Return Nothing
                End If
            Next
            ' Reached only when no style matched; an empty border list makes styleList(0) throw.
            Dim firstBorderStyle As RngBorderItem =
                    StyleLibrary.GetActiveStyle().GetTopBorderStyle(styleList(0))
            ApplyBorderStyleToChartPart(firstBorderStyle, selection)

            Return styleList(0)
        End Function

        ''' <summary>
        ''' Apply a border style to chart part
        ''' </summary>
        ''' <param name="selection">Chart part</param>
        Public Shared Sub ApplyBordersToChartPart _
                (selection As Object,
                 borderFormatList As LineStyle)

            ' Applies a given LineStyle directly, with no cycling, for example one returned by the
            ' Function overload.
            Dim borderStyle As RngBorderItem = StyleLibrary.GetActiveStyle().GetTopBorderStyle(borderFormatList)
            ApplyBorderStyleToChartPart(borderStyle, selection)
        End Sub

        ''' <summary>
        ''' Uses the same TypeName dispatch as GetChartFont but over more part types; a LegendEntry
        ''' maps to the border of its legend key.
        ''' </summary>
        Private Shared Function GetChartPartBorder(selection As Object) As Border
            Select Case TypeName(selection)
                Case "ChartArea"
                    Dim selectedChartArea As ChartArea = DirectCast(selection, ChartArea)
                    Return selectedChartArea.Border

                Case "ChartTitle"
                    Dim selectedChartTitle As ChartTitle = DirectCast(selection, ChartTitle)
                    Return selectedChartTitle.Border

                Case "Axis"
                    Dim selectedAxis As Axis = DirectCast(selection, Axis)
                    Return selectedAxis.Border

                Case "Point"
                    Dim selectedPoint As Xl.Point = DirectCast(selection, Xl.Point)
                    Return selectedPoint.Border

                Case "PlotArea"
                    Dim selectedPlotArea As PlotArea = DirectCast(selection, PlotArea)
                    Return selectedPlotArea.Border

                Case "Legend"
                    Dim selectedLegend As Legend = DirectCast(selection, Legend)
                    Return selectedLegend.Border

                Case "DataTable"
                    Dim selectedData As Xl.DataTable = DirectCast(selection, Xl.DataTable)
                    Return selectedData.Border

                Case "AxisTitle"
                    Dim selectedAxis As AxisTitle = DirectCast(selection, AxisTitle)
                    Return selectedAxis.Border

                Case "DataLabels"
                    Dim selectedDataLabels As DataLabels = DirectCast(selection, DataLabels)
                    Return selectedDataLabels.Border

                Case "DataLabel"
                    Dim selectedDataLabel As DataLabel = DirectCast(selection, DataLabel)
                    Return selectedDataLabel.Border

                Case "Series"
                    Dim selectedSeries As Series = DirectCast(selection, Series)
                    Return selectedSeries.Border

                Case "LegendEntry"
                    Dim selectedLegendEntry As LegendEntry = DirectCast(selection, LegendEntry)
                    Return selectedLegendEntry.LegendKey.Border

                Case "Gridlines"
                    Dim selectedGridlines As Gridlines = DirectCast(selection, Gridlines)
                    Return selectedGridlines.Border

                Case "ErrorBars"
                    Dim selectedErrorBars As ErrorBars = DirectCast(selection, ErrorBars)
                    Return selectedErrorBars.Border

                Case "DropLines"
                    Dim selectedDropLines As DropLines = DirectCast(selection, DropLines)
                    Return selectedDropLines.Border

                Case "Trendline"
                    Dim selectedTrendline As Trendline = DirectCast(selection, Trendline)
                    Return selectedTrendline.Border

                Case Else
                    Log.[Error]($"Trying to apply background color to an unexpected chart item type : {TypeName(selection)}")
                    Return TryGetBorderWithLateBinding(selection)
            End Select
        End Function

        <DebuggerNonUserCode>
        Private Shared Function TryGetBorderWithLateBinding(selection As Object) As Border
            Try
                Return DirectCast(selection.Border, Border)
            Catch ex As Exception
                Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.BorderNotSupportedOnChartElement, ex)
            End Try
        End Function

        ''' <summary>
        ''' A no-border style is routed to ApplyNoBorderToChartPart. Otherwise the Border object is
        ''' tried first and, if that throws, the style is applied through the part's ChartFormat
        ''' instead.
        ''' </summary>
        Private Shared Sub ApplyBorderStyleToChartPart(borderStyle As RngBorderItem, selection As Object)
            If borderStyle.IsNoBorder() Then
                ApplyNoBorderToChartPart(selection)
            Else
                Dim border As Border = GetChartPartBorder(selection)
                Try
                    borderStyle.ApplyToChartPart(border)
                Catch
                    ' GetChartPartFormat covers fewer types than GetChartPartBorder, so this
                    ' fallback can itself go through late binding and throw an
                    ' ErrorMessageException.
                    Dim chartFormat As ChartFormat = GetChartPartFormat(selection)
                    borderStyle.ApplyToChartPart(chartFormat)
                End Try
            End If
        End Sub

        Friend Shared Sub ApplyNoBorderToChartPart(selection As Object)
            ' The border is resolved before the type check, so an unsupported part type throws
            ' here even on the ErrorBars path.
            Dim border As Border = GetChartPartBorder(selection)
            ' Error bars are hidden through their Format line instead of having LineStyle set to
            ' xlNone.
            If ChartPartMustHaveABorder(selection) Then
                TryHideChartPart(selection)
                Return
            End If

            Try
                border.LineStyle = Xl.Constants.xlNone
            Catch
                ' Reached when setting xlNone throws; hides the line through the ChartFormat,
                ' which can still throw for part types GetChartPartFormat cannot resolve.
                Dim chartFormat As ChartFormat = GetChartPartFormat(selection)
                chartFormat.Line.Visible = MsoTriState.msoFalse
            End Try
        End Sub

        ''' <summary>
        ''' Compares the exact TypeName, so only parts reported as "ErrorBars" match.
        ''' </summary>
        Private Shared Function ChartPartMustHaveABorder(selection As Object) As Boolean
            Dim selectionTypesWithBorder As String() = {"ErrorBars"}
            Dim selectionType As String = TypeName(selection)
            Return selectionTypesWithBorder.Contains(selectionType)
        End Function

        ''' <summary>
        ''' Late-bound; a part without a Format line is left as it is, with no error raised.
        ''' </summary>
        <DebuggerNonUserCode>
        Private Shared Sub TryHideChartPart(selection As Object)
            Try
                selection.Format.Line.Visible = MsoTriState.msoFalse
            Catch
            End Try
        End Sub

#End Region

#Region "Chart Background Color"

        ''' <summary>
        ''' Gets a Excel.ChartFormat object (background) from a chart item
        ''' </summary>
        ''' <param name="selection">Chart part: ChartArea, ChartTitle, Axis,
        ''' Point, PlotArea, Legend, DataTable, AxisTitle, 
        ''' DataLabels, DataLabel or Series</param>
        Public Shared Function GetChartPartFormat _
                (selection As Object) As ChartFormat
            ' Maps a part to its Office drawing format for fills and lines; the border fallbacks
            ' in this class rely on it when the Border API throws.
            Select Case TypeName(selection)
                Case "ChartArea"
                    Dim selectedChartArea As ChartArea = DirectCast(selection, ChartArea)
                    Return selectedChartArea.Format

                Case "ChartTitle"
                    Dim selectedChartTitle As ChartTitle = DirectCast(selection, ChartTitle)
                    Return selectedChartTitle.Format

                Case "Axis"
                    Dim selectedAxis As Axis = DirectCast(selection, Axis)
                    Return selectedAxis.Format

                Case "Point"
                    Dim selectedPoint As Xl.Point = DirectCast(selection, Xl.Point)
                    Return selectedPoint.Format

                Case "PlotArea"
                    Dim selectedPlotArea As PlotArea = DirectCast(selection, PlotArea)
                    Return selectedPlotArea.Format

                Case "Legend"
                    Dim selectedLegend As Legend = DirectCast(selection, Legend)
                    Return selectedLegend.Format

                Case "DataTable"
                    Dim selectedDataTable As Xl.DataTable = DirectCast(selection, Xl.DataTable)
                    Return selectedDataTable.Format

                Case "AxisTitle"
                    Dim selectedAxisTitle As AxisTitle = DirectCast(selection, AxisTitle)
                    Return selectedAxisTitle.Format

                Case "DataLabels"
                    Dim selectedDataLabels As DataLabels = DirectCast(selection, DataLabels)
                    Return selectedDataLabels.Format

                Case "DataLabel"
                    Dim selectedDataLabel As DataLabel = DirectCast(selection, DataLabel)
                    Return selectedDataLabel.Format

                Case "Series"
                    Dim selectedSeries As Series = DirectCast(selection, Series)
                    Return selectedSeries.Format

                ' Gridlines, legend entries and any other type not listed fall to late binding,
                ' which throws an ErrorMessageException with the background message if the part
                ' has no Format.
                Case Else
                    Log.[Error]($"Trying to apply background color to an unexpected chart item type : {TypeName(selection)}")
                    Return TryGetChartFormatWithLateBinding(selection)
            End Select

        End Function

        <DebuggerNonUserCode>
        Private Shared Function TryGetChartFormatWithLateBinding(selection As Object) As ChartFormat
            Try
                Return DirectCast(selection.Format, ChartFormat)
            Catch ex As Exception
                Throw New ErrorMessageException(Messages.Instance.Excel.StyleLib.BackgroundNotSupportedOnChartElement, ex)
            End Try
        End Function

#End Region

    End Class

End Namespace
