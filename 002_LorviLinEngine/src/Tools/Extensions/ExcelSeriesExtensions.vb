Option Explicit On
Option Strict Off

Imports System.Runtime.CompilerServices
Imports Microsoft.Office.Interop.Excel

Namespace Tools.Extensions

''' <summary>
''' Option Strict is Off here, so the Series members below are late bound.
''' </summary>
Public Module ExcelSeriesExtensions
  ''' <summary>
  ''' Attempts to get the first series found in collection
  ''' </summary>
  ''' <param name="seriesCollection">Series Collection</param>
  ''' <param name="seriesName">series name</param>
  ''' <returns>Series or Nothing</returns>
  <Extension()>
  Public Function TryGetSeriesWithName(seriesCollection As SeriesCollection, seriesName As String) As Series
    ' The Office collection is 1-based, so the loop runs from 1 to Count. If the collection is
    ' empty, the result is Nothing.
    For i = 1 To seriesCollection.Count
      If seriesCollection.Item(i).Name = seriesName Then
        Return seriesCollection.Item(i)
      End If
    Next
    Return Nothing
  End Function
  ''' <summary>
  ''' Returns True if series type is a pie chart
  ''' </summary>
  ''' <param name="s">Series</param>
  <Extension()>
  Public Function IsPieChartSeries(s As Series) As Boolean
    ' Bar-of-pie, pie-of-pie and the doughnut types also count as pie here.
    Return s.ChartType = XlChartType.xlBarOfPie OrElse
           s.ChartType = XlChartType.xlPie OrElse
           s.ChartType = XlChartType.xlPieOfPie OrElse
           s.ChartType = XlChartType.xlPieExploded OrElse
           s.ChartType = XlChartType.xl3DPie OrElse
           s.ChartType = XlChartType.xl3DPieExploded OrElse
           s.ChartType = XlChartType.xlDoughnut OrElse
           s.ChartType = XlChartType.xlDoughnutExploded
  End Function
  ''' <summary>
  ''' determines if series cariez a radar, scatter or line chart
  ''' </summary>
  ''' <param name="series"></param>
  ''' <returns></returns>
  <Extension()>
  Public Function IsRadarOrScatterOrLine(series As Series) As Boolean
    ' Area, column and bar types fall through to False.
    Select Case series.ChartType
      Case XlChartType.xlRadar,
        XlChartType.xlRadarMarkers,
        XlChartType.xlRadarFilled,
        XlChartType.xlXYScatter,
        XlChartType.xlXYScatterSmooth,
        XlChartType.xlXYScatterSmoothNoMarkers,
        XlChartType.xlXYScatterLines,
        XlChartType.xlXYScatterLinesNoMarkers,
        XlChartType.xlLine,
        XlChartType.xl3DLine,
        XlChartType.xlLineMarkers,
        XlChartType.xlLineMarkersStacked,
        XlChartType.xlLineMarkersStacked100,
        XlChartType.xlLineStacked,
        XlChartType.xlLineStacked100
        Return True
    End Select
    Return False
  End Function

  ''' <summary>
  ''' Returns True if series has label, False or exception raised otherwise.
  ''' See issue http://download.microsoft.com/download/9/0/4/90402014-F8E2-497F-AE1F-8561C35EAFA2/476918F9-E2E4-4E3F-BB66-BC2B15E16D32.htm
  '''  PowerPoint 2007 sometime throw errors when activating the ribbon -> Try/Catch all the time
  ''' </summary>
  <Extension()>
  Public Function TrySaferHasDataLabels(series As Series) As Boolean
    ' Any exception gives False, so False does not prove that the series has no labels.
    Try
      Return series.HasDataLabels
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' from : stackoverflow.com/questions/23042291/get-array-items-that-are-strings-value-arrays-fails-vb
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="series"></param>
  ''' <returns></returns>
  <Extension()>
  Public Iterator Function GetValues(Of T)(series As Series) As IEnumerable(Of T)
    ' Values is read only when enumeration starts, and it is read again for each new enumeration.
    Dim values = series.Values
    ' The returned array is 1-based, so the loop runs from 1 to Length. For example, three values
    ' are read as values(1) to values(3).
    For i = 1 To values.Length
      Dim item = values(i)
      ' The type must match exactly. A Double is not yielded for T = Integer, and Nothing entries
      ' are skipped.
      If item?.GetType() = GetType(T) Then
        Yield CType(item, T)
      End If
    Next i
  End Function
  ''' <summary>
  ''' Enumerate all points of the series
  ''' </summary>
  ''' <param name="series"></param>
  ''' <returns></returns>
  <Extension()>
  Public Iterator Function GetPoints(series As Series) As IEnumerable(Of Point)
    ' Points are read lazily, one by one, from a 1-based collection.
    Dim points = series.Points()
    For i As Integer = 1 To points.Count
      Yield CType(points(i), Point)
    Next i
  End Function

End Module
End Namespace
