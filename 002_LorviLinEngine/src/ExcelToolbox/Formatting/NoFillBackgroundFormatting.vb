' Removes the fill from whatever object is passed in, which can be a worksheet range, a chart
' series, a chart point or another chart part. Apply first tries a Range cast. If that fails, it
' asks SelectionHelper for the chart part type. Series and points lose their marker colors. Any
' other part has the fill of its ChartFormat hidden.
Imports LorviLin.Engine.Excel.MiseEnPage.RangeFormatItems
Imports LorviLin.Engine.ExcelToolbox.Charts

Namespace ExcelToolbox.Formatting
    Public Class NoFillBackgroundFormatting
        Implements IGenericBackgroundFormatting

        Public Function IsAlreadyAppliedTo(obj As Object) As Boolean Implements IGenericBackgroundFormatting.IsAlreadyAppliedTo
            ' Returns False for every object, so this formatting never reports that it is already
            ' in place.
            Return False
        End Function

        Public Sub Apply(obj As Object) Implements IGenericBackgroundFormatting.Apply
            Dim range = TryCast(obj, Microsoft.Office.Interop.Excel.Range)
            If range IsNot Nothing Then
                RemoveBackgroundFromRange(range)
            Else
                Select Case SelectionHelper.GetSelectionType(obj)
                    Case ChartPartType.Series
                        Dim series = CType(obj, Microsoft.Office.Interop.Excel.Series)
                        RemoveBackgroundFromSeries(series)
                    Case ChartPartType.Point
                        Dim point = CType(obj, Microsoft.Office.Interop.Excel.Point)
                        RemoveBackgroundFromPoint(point)
                    Case Else
                        ' Every chart part that is not a series or point ends up here, and
                        ' ChartFormatter must supply a ChartFormat for it.
                        RemoveBackgroundFromChartFormat(ChartFormatter.GetChartPartFormat(obj))
                End Select
            End If
        End Sub

        Private Sub RemoveBackgroundFromRange(range As Microsoft.Office.Interop.Excel.Range)
            range.Interior.ColorIndex = 0
        End Sub

        Private Sub RemoveBackgroundFromChartFormat(chartFormat As Microsoft.Office.Interop.Excel.ChartFormat)
            chartFormat.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        End Sub

        Private Sub RemoveBackgroundFromPoint(point As Microsoft.Office.Interop.Excel.Point)
            ' For points and series only the marker colors are cleared, and the fill of the point
            ' or series itself is not changed.
            point.MarkerForegroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
            point.MarkerBackgroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        End Sub

        Private Sub RemoveBackgroundFromSeries(series As Microsoft.Office.Interop.Excel.Series)
            series.MarkerForegroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
            series.MarkerBackgroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        End Sub
    End Class
End Namespace
