' Selects a CAGR wrapper for an Excel chart and implements the stacked-waterfall variant. That
' variant reads its start value from the first pillar cell and its end value from the last. It
' counts time intervals as the number of nonzero pillars minus one. It decides inversion from the
' series signs and the Y-axis direction.
Imports LorviLin.Engine.ExcelToolbox.Charts.Markers
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.Tools.Extensions
Imports Microsoft.Office.Interop.Excel
Imports System.Reflection
Namespace ExcelToolbox.Charts
    Public Class CagrChartWrapperFactory

        ''' <summary>
        ''' The checks run in order and the first match wins; a chart matching none gets the generic
        ''' wrapper.
        ''' </summary>
        Friend Shared Function Create(chart As Chart) As CagrChartWrapper
            If ChartTypeMarker.IsSimpleWaterfall(chart) Then Return New CagrWaterfall(chart)
            If ChartTypeMarker.IsStackedWaterfall(chart) Then Return New CagrStackedWaterfall(chart)
            If ChartTypeMarker.IsOldStackedWaterfall(chart) Then Return New OldCagrStackedWaterfall(chart)
            Return New CagrXlChart(chart)
        End Function

    End Class

    Friend Class CagrStackedWaterfall
        Inherits CagrChartWrapper

        Private ReadOnly Property Pillars As Range
            Get
                Return StackedWaterfall.GetPillarsRange(Chart)
            End Get
        End Property

        Protected Overrides ReadOnly Property NumberOfTimeIntervals As Integer
            Get
                ' Example: pillars 100, 0, 120, 150 give three nonzero results, so two intervals;
                ' all-zero pillars give -1.
                Return NumberOfIntermediaryResults() - 1
            End Get
        End Property

        Protected Overrides Function InvertCagr() As Boolean
            ' Inverts when exactly one condition holds; all-negative values on a reversed axis
            ' cancel out.
            Return HasOnlyNegativeValues() <> IsYAxisReversed
        End Function

        Private Function NumberOfIntermediaryResults() As Integer
            Dim result = 0
            For Each cell As Range In Pillars
                ' A cell whose value converts to zero is not counted.
                If CDbl(cell.Value(Missing.Value)) <> 0 Then
                    result += 1
                End If
            Next
            Return result
        End Function

        Friend Sub New(ByRef chart As Chart)
            MyBase.New(chart)
        End Sub

        Protected Overrides ReadOnly Property InitialValue As Double
            Get
                Dim firstPoint As Range = CType(Pillars(1), Range)
                Return CDbl(firstPoint.Value(Missing.Value))
            End Get
        End Property

        Protected Overrides ReadOnly Property FinalValue As Double
            Get
                ' Reads the last cell of the pillars range.
                Dim firstPoint As Range = CType(Pillars(Pillars.Cells.Count), Range)
                Return CDbl(firstPoint.Value(Missing.Value))
            End Get
        End Property

        Friend Overrides Sub CreateOrUpdateCagr()
            ' Existing CAGR is removed before re-adding, so repeated calls rebuild it.
            DeleteCagr()
            AddFlatCagr()
        End Sub

        Private Function HasOnlyNegativeValues() As Boolean
            Dim serieA = CType(Chart.SeriesCollection(), SeriesCollection).TryGetSeriesWithName("TLA")
            Dim serieB = CType(Chart.SeriesCollection(), SeriesCollection).TryGetSeriesWithName("TLB")

            ' Union drops duplicate values, and All on an empty list returns True.
            Dim values = serieA.GetValues(Of Double)().Union(serieB.GetValues(Of Double)()).ToList()
            Return values.All(Function(v) v < 0)
        End Function
    End Class


End Namespace
