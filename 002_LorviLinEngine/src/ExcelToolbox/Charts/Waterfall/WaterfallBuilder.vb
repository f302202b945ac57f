Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts.Waterfall
Class WaterfallBuilder
    Inherits WaterfallBuilderBase

    Public Overrides ReadOnly Property LorviLinAction As Stats.Tracking.LorviLinActions
        Get
            Return Stats.Tracking.LorviLinActions.XLSBridge
        End Get
    End Property

    Protected Overrides Function UpdateWaterfallFromRange(sourceRange As MsExcel.Range, waterfallToUpdate As MsExcel.Chart) As Boolean
        If RangeIsValid(sourceRange) = False Then Return False

        Dim waterfallSource = SourceDataValidation.GetWaterfallLabelDataAndTitle(sourceRange)

        If ContentIsValid(sourceRange, waterfallSource.Item2) = False Then Return False
        ' All checks run before the chart or helper data is touched. On failure the user has
        ' already been told, and nothing has changed.
        If CanAddHiddenSheet() = False Then Return False

        CreateOrUpdateWaterfall(waterfallSource.Item1, waterfallSource.Item2, waterfallSource.Item3, waterfallToUpdate)
        Return True
    End Function

    Protected Overrides Function CreateWaterfallFromRange(sourceRange As MsExcel.Range) As Boolean
        If RangeIsValid(sourceRange) = False Then Return False

        Dim waterfallSource = SourceDataValidation.GetWaterfallLabelDataAndTitle(sourceRange)

        If ContentIsValid(sourceRange, waterfallSource.Item2) = False Then Return False
        If CanAddHiddenSheet() = False Then Return False

        CreateOrUpdateWaterfall(waterfallSource.Item1, waterfallSource.Item2, waterfallSource.Item3)
        Return True
    End Function

    Private Shared Function RangeIsValid(sourceRange As MsExcel.Range) As Boolean
        Dim isRangeValid = SourceDataValidation.IsRangeValidForWaterfallCreation(sourceRange)
        If isRangeValid.Item1 = False Then
            UserDialog.ShowMsgBox(isRangeValid.Item2, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleActionImpossible)
            Return False
        End If

        Return True
    End Function

    Private Shared Function CanAddHiddenSheet() As Boolean
        Dim wb = Excel.Application.ActiveWorkbook
        ' Structure protection only blocks the action when no helper sheet exists yet, because
        ' only then would a sheet need to be added.
        If WaterfallSheetExists(wb) = False AndAlso wb.ProtectStructure Then
            UserDialog.ShowMsgBox(Messages.Instance.Excel.WbProtected, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleActionImpossible)
            Return False
        End If

        Return True
    End Function

    Private Sub CreateOrUpdateWaterfall(sourceLabel As MsExcel.Range, sourceData As MsExcel.Range, sourceTitle As MsExcel.Range, Optional waterfall As MsExcel.Chart = Nothing)
        ' Recalculating first makes sure the helper formulas read current values even when the
        ' workbook uses manual calculation.
        sourceData.Calculate()
        Dim computedWaterfallData = HiddenSheetComputation.ComputeSourceData(sourceData)
        ' The helper range is recalculated before its cells are read for labels and axis bounds
        ' below.
        computedWaterfallData.Calculate()

        Dim clientHasFilledTitle = sourceTitle IsNot Nothing
        If waterfall Is Nothing Then waterfall = CreateWaterfallWithDefaultFormats(sourceData, computedWaterfallData, clientHasFilledTitle)

        Dim serieCollec = CType(waterfall.SeriesCollection(), MsExcel.SeriesCollection)
        ' Series are found by name, and Item fails if a name is missing. These names must match
        ' those set in CreateWaterfallWithDefaultFormats, and each series reads a fixed helper
        ' column, from 1 to 6.
        Dim ItmRst As MsExcel.Series = serieCollec.Item("Intermediary Results")
        ItmRst.Values = computedWaterfallData.Columns(1)
        Dim ItmSD As MsExcel.Series = serieCollec.Item("Supporting Values")
        ItmSD.Values = computedWaterfallData.Columns(2)
        Dim ItmVPA As MsExcel.Series = serieCollec.Item("Positive Variations above x-Axis")
        ItmVPA.Values = computedWaterfallData.Columns(3)
        Dim ItmVPB As MsExcel.Series = serieCollec.Item("Positive Variations below x-Axis")
        ItmVPB.Values = computedWaterfallData.Columns(4)
        Dim ItmVNA As MsExcel.Series = serieCollec.Item("Negative Variations above x-Axis")
        ItmVNA.Values = computedWaterfallData.Columns(5)
        Dim ItmVNB As MsExcel.Series = serieCollec.Item("Negative Variations below x-Axis")
        ItmVNB.Values = computedWaterfallData.Columns(6)

        AddDataLabels(sourceData, computedWaterfallData, serieCollec, ItmRst)

        Dim style = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat
        ' The supporting series only lifts the floating bars, so it is hidden rather than removed.
        ItmSD.Fill.Visible = False
        ItmRst.Interior.Color = style.CustomColors.BridgeTotal
        ItmVPA.Interior.Color = style.CustomColors.BridgeUp
        ItmVPB.Interior.Color = style.CustomColors.BridgeUp
        ItmVNA.Interior.Color = style.CustomColors.BridgeDown
        ItmVNB.Interior.Color = style.CustomColors.BridgeDown

        With waterfall
            .HasTitle = clientHasFilledTitle
            ' The title is linked to the cell, so later edits to the cell update the title.
            If clientHasFilledTitle Then .ChartTitle.Formula = "='" + sourceTitle.Worksheet.NameFormulaCompatible() + "'!" + sourceTitle.AddressLocal(False, False)
        End With

        If sourceLabel IsNot Nothing Then
            ItmRst.XValues = sourceLabel
            waterfall.Axes(MsExcel.XlAxisType.xlCategory, MsExcel.XlAxisGroup.xlPrimary).TickLabelPosition = MsExcel.XlTickLabelPosition.xlTickLabelPositionLow
        Else
            ' With no labels, category values are cleared and tick labels hidden, so no default
            ' numbers appear.
            ItmRst.XValues = ""
            waterfall.Axes(MsExcel.XlAxisType.xlCategory, MsExcel.XlAxisGroup.xlPrimary).TickLabelPosition = MsExcel.XlTickLabelPosition.xlTickLabelPositionNone
        End If

        Dim axe = CType(waterfall.Axes(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary), MsExcel.Axis)
        ' The helper cell in column 9 drives the value axis. A positive value becomes the minimum
        ' and a negative value becomes the maximum. Zero returns both bounds to automatic, which
        ' also clears a bound left by an earlier refresh.
        If computedWaterfallData.Cells(1, 9).value <> 0 Then
            If computedWaterfallData.Cells(1, 9).value > 0 Then
                axe.MinimumScale = CType(computedWaterfallData.Cells(1, 9), MsExcel.Range).Value
            Else
                axe.MaximumScale = computedWaterfallData.Cells(1, 9).value
            End If
        Else
            axe.MinimumScaleIsAuto = True
            axe.MaximumScaleIsAuto = True
        End If

        If (waterfall.SaferHasAxis(MsExcel.XlAxisType.xlValue)) Then
            ' Value tick labels copy the format of the first helper cell. Unlinking stops Excel
            ' from replacing it with the source format.
            waterfall.Axes(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary).TickLabels.NumberFormatLocal = computedWaterfallData.Cells(1, 1).NumberFormatLocal
            waterfall.Axes(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary).TickLabels.NumberFormatLinked = False
        End If

        'Bug with Excel 2013
        Try
            ' This lets data in hidden rows and columns still plot. A failure here is ignored so
            ' the chart is still kept.
            waterfall.PlotVisibleOnly = False
        Catch
        End Try
    End Sub

    Private Sub AddDataLabels(sourceData As MsExcel.Range, computedWaterfallData As MsExcel.Range, typedSeriesCollection As MsExcel.SeriesCollection, intermediaryResults As MsExcel.Series)
        ' No fallback here: the chart must already hold "Label Position". The three label series
        ' below are created on demand instead.
        Dim serieLabelPosition As MsExcel.Series = typedSeriesCollection.Item("Label Position")
        serieLabelPosition.Values = computedWaterfallData.Columns(7)

        ' Both series read column 12. Only the label position chosen in FormatDataLabels, above or
        ' below, makes them differ.
        Dim serieLabelPositionAbove = GetOrCreateLabelSeriesAndUpdateValues(typedSeriesCollection, "Label above Positions", computedWaterfallData.Columns(12))
        Dim serieLabelPositionBelow = GetOrCreateLabelSeriesAndUpdateValues(typedSeriesCollection, "Label below Positions", computedWaterfallData.Columns(12))
        Dim serieLabelPositionNegativeInside As MsExcel.Series = GetOrCreateLabelSeriesAndUpdateValues(typedSeriesCollection, "Label position for negative effects inside bars", computedWaterfallData.Columns(7))

        Dim style = StyleLibrary.GetInstance(True).ActiveStyle.ChartFormat
        ' There are three label modes. The first puts labels above and below the bars. The second
        ' puts labels inside the bars, with separate fonts for increases and decreases. The third
        ' puts one label per bar, linked to the source cell. Series not used by the chosen mode
        ' have their labels turned off so that stale labels from an earlier mode are cleared.
        If style.DisplayWaterfallLabelsAboveAndBelowBars Then
            serieLabelPosition.HasDataLabels = False
            serieLabelPositionNegativeInside.HasDataLabels = False

            Dim positiveLabels = CType(computedWaterfallData.Columns(13), MsExcel.Range)
            Dim negativeLabels = CType(computedWaterfallData.Columns(14), MsExcel.Range)
            AddDataLabelsForPositiveAndNegativeEffects(computedWaterfallData, sourceData, intermediaryResults, positiveLabels, negativeLabels,
                                                       serieLabelPositionAbove, serieLabelPositionBelow)

            FormatDataLabels(style.WaterfallNegativeLabelFont, serieLabelPositionBelow, MsExcel.XlDataLabelPosition.xlLabelPositionBelow)
            FormatDataLabels(style.WaterfallPositiveLabelFont, serieLabelPositionAbove, MsExcel.XlDataLabelPosition.xlLabelPositionAbove)
        Else
            If Not style.UseSameFontForPositiveAndNegativeEffects Then
                serieLabelPositionAbove.HasDataLabels = False
                serieLabelPositionBelow.HasDataLabels = False

                Dim positiveLabels = CType(computedWaterfallData.Columns(13), MsExcel.Range)
                Dim negativeLabels = CType(computedWaterfallData.Columns(14), MsExcel.Range)
                AddDataLabelsForPositiveAndNegativeEffects(computedWaterfallData, sourceData, intermediaryResults, positiveLabels, negativeLabels, serieLabelPosition,
                                                           serieLabelPositionNegativeInside)

                FormatDataLabels(style.WaterfallNegativeLabelFont, serieLabelPositionNegativeInside, MsExcel.XlDataLabelPosition.xlLabelPositionCenter)
                FormatDataLabels(style.WaterfallPositiveLabelFont, serieLabelPosition, MsExcel.XlDataLabelPosition.xlLabelPositionCenter)
            Else
                serieLabelPositionAbove.HasDataLabels = False
                serieLabelPositionBelow.HasDataLabels = False
                serieLabelPositionNegativeInside.HasDataLabels = False

                AddDataLabels(sourceData, computedWaterfallData, intermediaryResults, serieLabelPosition)
                FormatDataLabels(style.WaterfallResultLabelFont, serieLabelPosition, MsExcel.XlDataLabelPosition.xlLabelPositionCenter, True)
            End If
        End If

        FormatDataLabels(style.WaterfallResultLabelFont, intermediaryResults, MsExcel.XlDataLabelPosition.xlLabelPositionCenter)
    End Sub

    ''' <summary>
    ''' If Item fails for any reason, a new series is added and formatted as a label series.
    ''' </summary>
    Private Shared Function GetOrCreateLabelSeriesAndUpdateValues(seriesCollection As MsExcel.SeriesCollection, name As String, values As MsExcel.Range) As MsExcel.Series
        Dim series As MsExcel.Series
        Try
            series = seriesCollection.Item(name)
            series.Values = values
        Catch ex As Exception
            series = seriesCollection.NewSeries()
            series.Name = name
            series.Values = values
            FormatAsLabelSeries(series)
        End Try

        Return series
    End Function

    Private Shared Function WaterfallSheetExists(activeWorkbook As MsExcel.Workbook) As Boolean
        ' Either sheet name counts as an existing helper sheet.
        Return ToolsExcel.IsExistingWs(activeWorkbook, "Bf3p1") OrElse ToolsExcel.IsExistingWs(activeWorkbook, "LORVILIN_Waterfall")
    End Function

    Private Sub AddDataLabels(sourceData As MsExcel.Range, computedWaterfallData As MsExcel.Range, intermediaryResults As MsExcel.Series, labelPositions As MsExcel.Series)
        Dim countofChartValue = sourceData.Cells.Count
        For i = 1 To countofChartValue
            Dim cell As MsExcel.Range = sourceData.Cells(i)
            Dim point = CType(labelPositions.Points(i), MsExcel.Point)
            ' Non-empty text in helper column 1 marks a total bar. Its label moves onto the total
            ' series point, and the label-position point loses its label.
            Dim isEmpty = String.IsNullOrEmpty(computedWaterfallData.Cells(i, 1).text)

            If isEmpty Then
                AddDataLabelLinkedToCell(cell, point)
            Else
                point.HasDataLabel = False
                AddDataLabelLinkedToCell(cell, intermediaryResults.Points(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Any failure is ignored, which leaves that point without a label instead of aborting the
    ''' whole chart.
    ''' </summary>
    Private Shared Sub AddDataLabelLinkedToCell(sourceCell As MsExcel.Range, point As MsExcel.Point)
        Try
            Dim sourceWs = sourceCell.Worksheet
            point.HasDataLabel = True
            With point.DataLabel
                ' The label is a formula pointing at the cell, so it follows later edits and the
                ' cell's display format. The sheet name is quoted to allow spaces.
                .Text = "='" + sourceWs.NameFormulaCompatible() + "'!" + sourceCell.Address(False, False)
            End With
        Catch
        End Try
    End Sub

    Private Sub AddDataLabelsForPositiveAndNegativeEffects(computedWaterfallData As MsExcel.Range, sourceData As MsExcel.Range, intermediaryResults As MsExcel.Series,
                                                           positiveLabels As MsExcel.Range, negativeLabels As MsExcel.Range,
                                                           positivePositions As MsExcel.Series, negativePositions As MsExcel.Series)
        Dim countofChartValue = sourceData.Cells.Count
        For i = 1 To countofChartValue
            Dim positivePoint = CType(positivePositions.Points(i), MsExcel.Point)
            Dim negativePoint = CType(negativePositions.Points(i), MsExcel.Point)
            Dim isEmpty = String.IsNullOrEmpty(computedWaterfallData.Cells(i, 1).text)

            If isEmpty Then
                AddDataLabelLinkedToCell(positiveLabels.Cells(i), positivePoint)
                AddDataLabelLinkedToCell(negativeLabels.Cells(i), negativePoint)
            Else
                positivePoint.HasDataLabel = False
                negativePoint.HasDataLabel = False
                AddDataLabelLinkedToCell(sourceData.Cells(i), intermediaryResults.Points(i))
            End If
        Next
    End Sub

    Private Shared Sub FormatDataLabels(font As RngFont, series As MsExcel.Series, position As MsExcel.XlDataLabelPosition,
                                        Optional forceBoldToFalse As Boolean = False)
        Try
            With series.DataLabels
                .font.color = font._color
                .position = position
                .Font.Background = MsExcel.XlBackground.xlBackgroundTransparent
                .font.name = font._name
                .font.size = font._size
                ' The single-font mode passes True, so those labels are never bold.
                .font.bold = font._bold AndAlso Not forceBoldToFalse
                .Font.Italic = font._italic
            End With
        Catch
        End Try
    End Sub

    Private Function CreateWaterfallWithDefaultFormats(sourceData As MsExcel.Range, computedWaterfallData As MsExcel.Range, hasTitle As Boolean) As MsExcel.Chart
        ' The chart is placed to the right of the source range, 500 by 300 points.
        Dim objectCreated_waterfall As MsExcel.Chart = sourceData.Application.ActiveWorkbook.ActiveSheet.Shapes.addChart(MsExcel.XlChartType.xlColumnStacked, sourceData.Left + sourceData.Width, sourceData.Top, 500, 300).chart
        ' The waterfall type is read three columns left of the helper data and stored on the chart
        ' as a marker.
        Dim typeofWaterfall As Integer = computedWaterfallData.Cells(1, 1).Offset(0, -3).value
        ChartTypeMarker.MarkChart(objectCreated_waterfall, Charting.ChartType.Bridge, typeofWaterfall.ToString())


        'Delete charting of the created waterfall
        Dim serieCollec = CType(objectCreated_waterfall.SeriesCollection(), MsExcel.SeriesCollection)
        ' A newly added chart can already hold series. All of them are removed so that the series
        ' order and names below are the only ones present.
        While serieCollec.Count <> 0
            serieCollec.Cast(Of Object)().ElementAtOrDefault(0).Delete()
        End While

        serieCollec = CType(objectCreated_waterfall.SeriesCollection(), MsExcel.SeriesCollection)

        'Define empty serie Intermediary Results
        Dim ItmRst As MsExcel.Series = serieCollec.NewSeries()
        ItmRst.Name = "Intermediary Results"

        'Define empty serie Supporting Values
        Dim ItmSD As MsExcel.Series = serieCollec.NewSeries()
        ItmSD.Name = "Supporting Values"


        'Define empty serie Positive Variations above x-Axis
        Dim ItmVPA As MsExcel.Series = serieCollec.NewSeries()
        ItmVPA.Name = "Positive Variations above x-Axis"


        'Define empty serie Positive Variations below x-Axis
        Dim ItmVPB As MsExcel.Series = serieCollec.NewSeries()
        ItmVPB.Name = "Positive Variations below x-Axis"


        'Define empty serie Negative Variations above x-Axis 
        Dim ItmVNA As MsExcel.Series = serieCollec.NewSeries()
        ItmVNA.Name = "Negative Variations above x-Axis"


        'Define empty serie Negative Variations below x-Axis
        Dim ItmVNB As MsExcel.Series = serieCollec.NewSeries()
        ItmVNB.Name = "Negative Variations below x-Axis"

        Dim seriePosition As MsExcel.Series = serieCollec.NewSeries
        seriePosition.Name = "Label Position"

        Dim serieHaut As MsExcel.Series = serieCollec.NewSeries
        serieHaut.Name = "Label above Positions"

        Dim serieBas As MsExcel.Series = serieCollec.NewSeries
        serieBas.Name = "Label below Positions"

        Dim serieNegativeInside As MsExcel.Series = serieCollec.NewSeries
        serieNegativeInside.Name = "Label position for negative effects inside bars"


        'Load data range into intermediary table of excel
        ItmRst.Values = computedWaterfallData.Columns(1)
        ItmSD.Values = computedWaterfallData.Columns(2)
        ItmVPA.Values = computedWaterfallData.Columns(3)
        ItmVPB.Values = computedWaterfallData.Columns(4)
        ItmVNA.Values = computedWaterfallData.Columns(5)
        ItmVNB.Values = computedWaterfallData.Columns(6)
        seriePosition.Values = computedWaterfallData.Columns(7)
        serieHaut.Values = computedWaterfallData.Columns(12)
        serieBas.Values = computedWaterfallData.Columns(12)
        serieNegativeInside.Values = computedWaterfallData.Columns(7)


        'Title display and insert title text
        objectCreated_waterfall.HasTitle = hasTitle
        If hasTitle Then objectCreated_waterfall.ChartTitle.Format.TextFrame2.TextRange.Font.Size = 12

        With objectCreated_waterfall
            'Maximum point value display
            .Axes(MsExcel.XlAxisType.xlValue).Crossesat = -1000000000000000000
        End With

        'Charting magic
        ChartFormatter.AutoSmartFormatChart(objectCreated_waterfall)

        FormatAsLabelSeries(seriePosition)
        FormatAsLabelSeries(serieHaut)
        FormatAsLabelSeries(serieBas)
        FormatAsLabelSeries(serieNegativeInside)

        ItmRst.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone
        ItmSD.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone
        ItmVPA.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone
        ItmVPB.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone
        ItmVNA.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone
        ItmVNB.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone

        'Add automatic y axe 
        With objectCreated_waterfall
            .HasLegend = False
            ' A two-point line series at zero on the secondary group draws a dashed reference line
            ' at zero. It replaces the hidden axis line.
            .SeriesCollection().newseries
            With .SeriesCollection(.SeriesCollection().count)
                .XValues = "={-1,1}"
                .Values = "={0,0}"
                .name = "X-Axis"
                .axisgroup = MsExcel.XlAxisGroup.xlSecondary
                .ChartType = MsExcel.XlChartType.xlLine
                With .border
                    .linestyle = MsExcel.XlLineStyle.xlDash
                    .weight = MsExcel.XlBorderWeight.xlHairline
                    'Even the black, won't be defined here to keep thing in background
                End With
            End With
        End With
        Dim YSecAxle As Object
        ' The zero line takes the colour of the value axis border, or of the category axis when
        ' the chart has no value axis, so it matches the existing axes.
        If objectCreated_waterfall.SaferHasAxis(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary) Then
            YSecAxle = objectCreated_waterfall.Axes(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlPrimary).border.color
        Else
            YSecAxle = objectCreated_waterfall.Axes(MsExcel.XlAxisType.xlCategory, MsExcel.XlAxisGroup.xlPrimary).border.color
        End If
        objectCreated_waterfall.SeriesCollection(objectCreated_waterfall.SeriesCollection().count).border.color = YSecAxle


        ' With no secondary value axis, the zero line uses the primary value scale. The secondary
        ' category axis keeps the line's two points apart horizontally.
        objectCreated_waterfall.HasAxis(MsExcel.XlAxisType.xlValue, MsExcel.XlAxisGroup.xlSecondary) = False
        objectCreated_waterfall.HasAxis(MsExcel.XlAxisType.xlCategory, MsExcel.XlAxisGroup.xlSecondary) = True
        Dim secondaryAxis = DirectCast(objectCreated_waterfall.Axes(MsExcel.XlAxisType.xlCategory, MsExcel.XlAxisGroup.xlSecondary), MsExcel.Axis)
        With secondaryAxis
            ' Points sit on the tick marks rather than between them, and the axis crosses at its
            ' minimum. Together these stretch the zero line across the full plot width.
            .AxisBetweenCategories = False
            .Crosses = MsExcel.XlAxisCrosses.xlAxisCrossesMinimum
            .MajorTickMark = MsExcel.XlTickMark.xlTickMarkNone
            .MinorTickMark = MsExcel.XlTickMark.xlTickMarkNone
            .TickLabelPosition = MsExcel.XlTickLabelPosition.xlTickLabelPositionNone
            .Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        End With
        Return objectCreated_waterfall
    End Function

    Private Shared Sub FormatAsLabelSeries(serie As MsExcel.Series)
        ' Label series are scatter lines with no marker and no line. Only their data labels are
        ' visible, placed at the helper-column values.
        serie.ChartType = MsExcel.XlChartType.xlXYScatterLinesNoMarkers
        serie.MarkerStyle = MsExcel.XlMarkerStyle.xlMarkerStyleNone
        serie.Border.LineStyle = MsExcel.XlLineStyle.xlLineStyleNone
    End Sub
End Class
End Namespace
