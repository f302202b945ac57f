Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Charts
    ''' <summary>
    ''' CAGR of an ordinary column or line chart: from the first value of its first series to the
    ''' last, one period a category, drawn along the data above its first and last clusters.
    ''' </summary>
    Friend Class CagrXlChart
        Inherits CagrChartWrapper

        Friend Sub New(ByRef chart As Chart)
            MyBase.New(chart)
        End Sub

        Private ReadOnly Property Values As List(Of Double)
            Get
                Dim firstSeries As Series = CType(Chart.SeriesCollection(), SeriesCollection).Item(1)
                Return firstSeries.GetValues(Of Double)().ToList()
            End Get
        End Property

        Protected Overrides ReadOnly Property InitialValue As Double
            Get
                Return Values.First()
            End Get
        End Property

        Protected Overrides ReadOnly Property FinalValue As Double
            Get
                Return Values.Last()
            End Get
        End Property

        Protected Overrides ReadOnly Property NumberOfTimeIntervals As Integer
            Get
                Return Values.Count - 1
            End Get
        End Property

        ''' <summary>A growth rate between values of opposite signs means nothing: it shows as n/a.</summary>
        Protected Overrides Function ComputeCagr() As Double
            If HaveBoundingValuesDifferentSigns() Then Return Double.NaN
            Return MyBase.ComputeCagr()
        End Function

        Friend Overrides Sub CreateOrUpdateCagr()
            DeleteCagr()
            AddFollowDataCagr()
        End Sub
    End Class
End Namespace
