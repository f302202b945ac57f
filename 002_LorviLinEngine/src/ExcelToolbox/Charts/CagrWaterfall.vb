Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts
    ''' <summary>
    ''' CAGR of a simple waterfall: from its first total to its last, over as many periods as there
    ''' are totals between them, drawn flat above (or under) the bars.
    ''' </summary>
    Friend Class CagrWaterfall
        Inherits CagrChartWrapper

        Private Const TotalsSeriesName As String = "Intermediary Results"

        Friend Sub New(ByRef chart As Chart)
            MyBase.New(chart)
        End Sub

        ''' <summary>The totals of the waterfall, in order; variations stand at 0 in that series and are left out.</summary>
        Private ReadOnly Property Totals As List(Of Double)
            Get
                Dim series = CType(Chart.SeriesCollection(), SeriesCollection).TryGetSeriesWithName(TotalsSeriesName)
                If series Is Nothing Then Return New List(Of Double)
                Return series.GetValues(Of Double)().Where(Function(value) value <> 0).ToList()
            End Get
        End Property

        Protected Overrides ReadOnly Property InitialValue As Double
            Get
                Return Totals.First()
            End Get
        End Property

        Protected Overrides ReadOnly Property FinalValue As Double
            Get
                Return Totals.Last()
            End Get
        End Property

        Protected Overrides ReadOnly Property NumberOfTimeIntervals As Integer
            Get
                Return Totals.Count - 1
            End Get
        End Property

        ''' <summary>Under the bars when the totals are all negative, or when the value axis is reversed, not both.</summary>
        Protected Overrides Function InvertCagr() As Boolean
            Return Totals.All(Function(value) value < 0) <> IsYAxisReversed
        End Function

        Friend Overrides Sub CreateOrUpdateCagr()
            DeleteCagr()
            AddFlatCagr()
        End Sub
    End Class
End Namespace
