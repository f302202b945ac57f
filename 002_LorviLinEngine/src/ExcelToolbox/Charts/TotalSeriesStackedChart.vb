' Adds value labels to a stacked column chart whose last series holds the totals of the series
' below it. IsValidChart accepts either a plain stacked column chart or a combination chart where
' every series but the last is stacked columns and the last is a line. AddTotalDataLabels first
' checks that the last series equals the per-category sum of the others. If it does, it labels the
' lower series, turns the top series into a hidden line with styled labels above it, and removes
' its legend entry. If it does not, it shows a message to the user instead.
Imports XlChartType = Microsoft.Office.Interop.Excel.XlChartType
Imports SeriesCollection = Microsoft.Office.Interop.Excel.SeriesCollection
Imports Language = LorviLin.Common.Language
Imports XlDataLabelsType = Microsoft.Office.Interop.Excel.XlDataLabelsType
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts

Public Class TotalSeriesStackedChart

#Region "Properties"
    ''' <summary>
    ''' This is the chart given to the constructor. Every instance method reads and changes this
    ''' chart.
    ''' </summary>
    Private ReadOnly Property Chart As Microsoft.Office.Interop.Excel.Chart

#End Region

#Region "Constructor"
    Friend Sub New(chart As Microsoft.Office.Interop.Excel.Chart)
        Me.Chart = chart
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' A combination chart passes only if series 1 to Count-1 are all xlColumnStacked and series
    ''' Count is xlLine. For example, with 4 series, series 1 to 3 must be stacked columns and
    ''' series 4 must be a line.
    ''' </summary>
    Public Function IsValidChart() As Boolean
        Select Case Chart.ChartType
            Case XlChartType.xlColumnStacked
                Return True
            Case CType(Microsoft.Office.Interop.Excel.Constants.xlCombination, XlChartType)
                Dim stackedSeriesCount As Integer = 0

                Dim series As SeriesCollection = Chart.SeriesCollection()
                Dim seriesCount = series.Count - 1
                Dim lineSerie = seriesCount + 1

                For i = 1 To seriesCount
                    Dim serieType As Microsoft.Office.Interop.Excel.XlChartType = series.Item(i).ChartType
                    If serieType = XlChartType.xlColumnStacked Then
                        stackedSeriesCount += 1
                    End If
                Next

                ' If the collection has a single series, the loop does not run and 0 = 0 holds, so
                ' only the line check on series 1 decides the result.
                Return stackedSeriesCount = seriesCount AndAlso
                       series.Item(lineSerie).ChartType = XlChartType.xlLine
            Case Else
                Return False
        End Select
    End Function

    Public Sub AddTotalDataLabels()
        Dim series As SeriesCollection = Chart.SeriesCollection()

        If TotalSeriesStackedChart.IsTopSeriesTotal(series) Then
            TotalSeriesStackedChart.ApplyDataLabelToSeries(series)
            FormatTotalSeriesToAddDataLabels(series)
        Else
            LorviLin.Common.UserDialog.ShowMsgBox(Language.Messages.Instance.CustomCharts.WrongTopSeriesRepresentsTotal,
                                                 vbInformation + vbMsgBoxSetForeground,
                                                 Language.Messages.Instance.Common.TitleActionImpossible)
        End If
    End Sub

    ''' <summary>
    ''' Category count comes from the first series. For example, if series 1 has the values 2 and 4
    ''' and series 2 has 3 and 1, the top series must read 5 and 5 to pass.
    ''' </summary>
    Private Shared Function IsTopSeriesTotal(seriesCollection As SeriesCollection) As Boolean
        Dim series = seriesCollection.Item(seriesCollection.Count)
        Dim categoriesCount = GetCategoriesCount(seriesCollection)
        For i = 1 To categoriesCount
            Dim value = CDbl(series.Values(i))
            Dim total = CalculateTotal(seriesCollection, i)

            ' This is an exact Double comparison, so a total that differs only by rounding makes
            ' the check fail.
            If Not value.Equals(total) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function CalculateTotal(seriesCollection As SeriesCollection, category As Integer) As Double
        Dim total As Double = 0

        ' The last series is left out of the sum because it is the one being tested as the total.
        For i = 1 To seriesCollection.Count - 1
            Dim series = seriesCollection.Item(i)
            total += CDbl(series.Values(category))
        Next

        Return total
    End Function

    Private Shared Sub ApplyDataLabelToSeries(seriesCollection As SeriesCollection)
        ' The top series is skipped here. It gets its labels point by point in
        ' FormatTotalSeriesToAddDataLabels.
        For i = 1 To seriesCollection.Count - 1
            seriesCollection.Item(i).ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue)
        Next
    End Sub

    Private Sub FormatTotalSeriesToAddDataLabels(seriesCollection As SeriesCollection)
        Dim topSeriesCount = seriesCollection.Count
        Dim topSeries = seriesCollection.Item(topSeriesCount)
        ' The top series is changed to a line before the label position is set, because the Above
        ' position is used for line labels.
        topSeries.ChartType = XlChartType.xlLine
        Dim pointsCount = GetCategoriesCount(seriesCollection)

        Dim dataLabels As Microsoft.Office.Interop.Excel.DataLabels

        For i = 1 To pointsCount
            Dim point = CType(topSeries.Points(i), Microsoft.Office.Interop.Excel.Point)
            ApplyDataLabelWithDefaultStyle(point)
        Next

        ' The series-level DataLabels object is used to place every label above its point after
        ' each point's label was created.
        dataLabels = topSeries.DataLabels()
        dataLabels.Position = Microsoft.Office.Interop.Excel.XlDataLabelPosition.xlLabelPositionAbove

        ' The line is hidden so that only the total labels stay visible above the stacks.
        topSeries.Format.Line.Visible = False.ToMsoTriState

        ' The legend entry at the top series' index is removed. Any exception from reaching the
        ' legend or deleting the entry is ignored, so the labels already applied stay in place.
        Try
            CType(Chart.Legend.LegendEntries(topSeriesCount), Microsoft.Office.Interop.Excel.LegendEntry).Delete()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A new ChartStyle is created for each point, and its FontDefaut, StackLabel color and
    ''' FontDefaultSize are applied to that point's label font.
    ''' </summary>
    Private Shared Sub ApplyDataLabelWithDefaultStyle(point As Microsoft.Office.Interop.Excel.Point)
        point._ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue)
        Dim labelFont As Microsoft.Office.Interop.Excel.Font = point.DataLabel.Font
        Dim defaultStyle As New LorviLin.Engine.ExcelToolbox.Formatting.ChartStyle
        labelFont.FontStyle = defaultStyle.FontDefaut
        labelFont.Color = defaultStyle.CustomColors.StackLabel
        labelFont.Size = defaultStyle.FontDefaultSize
    End Sub

    ''' <summary>
    ''' The number of categories is the length of series 1's Values array. The other series are
    ''' assumed to have the same length when they are indexed by category.
    ''' </summary>
    Private Shared Function GetCategoriesCount(seriesCollection As SeriesCollection) As Integer
        Dim series = seriesCollection.Item(1)
        Return series.Values.length
    End Function

#End Region

End Class

End Namespace
