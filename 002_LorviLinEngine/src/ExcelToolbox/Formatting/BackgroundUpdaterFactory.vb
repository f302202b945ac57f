' Picks the background updater for a chart selection. Series and points on line, scatter or radar
' charts get updaters that work on the element itself. Every other selection, including series or
' points of other chart types, falls back to the generic chart-part updater. The selection kind is
' recognised from its COM type name.
Imports Microsoft.Office.Interop

Namespace ExcelToolbox.Formatting
    Friend Class BackgroundUpdaterFactory
        Public Shared Function BuildBackgroundUpdater(selection As Object) As IBackgroundUpdater
            If IsSeries(selection) Then
                Dim selectedSeries = DirectCast(selection, MsExcel.Series)
                ' Example: a series on an xlColumnClustered chart fails this test and falls
                ' through to the ChartPartBackgroundUpdater at the end.
                If IsRadarOrScatterOrLine(selectedSeries.ChartType) Then
                    Return New SeriesBackgroundUpdater(selection)
                End If
            ElseIf IsPoint(selection) Then
                ' The point's Parent is cast to Series so that the chart type tested is the one of
                ' the owning series.
                Dim parentSeries = DirectCast(DirectCast(selection, MsExcel.Point).Parent, MsExcel.Series)
                If IsRadarOrScatterOrLine(parentSeries.ChartType) Then
                    Return New PointBackgroundUpdater(selection)
                End If
            End If

            Return New ChartPartBackgroundUpdater(selection)
        End Function

        Private Shared Function IsSeries(selection As Object) As Boolean
            ' TypeName returns the COM class name, so comparing strings avoids casting an unknown
            ' selection object.
            Return TypeName(selection) = "Series"
        End Function

        Private Shared Function IsPoint(selection As Object) As Boolean
            Return TypeName(selection) = "Point"
        End Function

        Private Shared Function IsRadarOrScatterOrLine(chartType As MsExcel.XlChartType) As Boolean
            Select Case chartType
                Case MsExcel.XlChartType.xl3DLine, MsExcel.XlChartType.xlLine, MsExcel.XlChartType.xlLineMarkers,
                     MsExcel.XlChartType.xlXYScatterSmooth, MsExcel.XlChartType.xlXYScatterLines, MsExcel.XlChartType.xlLineStacked,
                     MsExcel.XlChartType.xlLineMarkersStacked, MsExcel.XlChartType.xlLineStacked100, MsExcel.XlChartType.xlLineMarkersStacked100,
                     MsExcel.XlChartType.xlXYScatterLinesNoMarkers, MsExcel.XlChartType.xlXYScatterSmoothNoMarkers, MsExcel.XlChartType.xlXYScatter,
                     MsExcel.XlChartType.xlRadar, MsExcel.XlChartType.xlRadarMarkers, MsExcel.XlChartType.xlRadarFilled
                    Return True
                Case Else
                    Return False
            End Select
        End Function
    End Class
End Namespace
