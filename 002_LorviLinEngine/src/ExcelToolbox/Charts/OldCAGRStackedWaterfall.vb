' Reads values from stacked waterfall charts in an older layout so the CAGR base class can compute
' its figures. The pilar range is fetched again from OldStackedWaterfallBuilder on every access.
' The initial value comes from the first pilar and the final value from the last category's pilar.
' The interval count comes from the number of non-zero pilars. Creating or updating always removes
' the existing CAGR before adding a flat one.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Charts.Waterfall

Namespace ExcelToolbox.Charts
''' <summary>Wrapper corresponding to stacked waterfall charts created using previous versions of the addin</summary>
Class OldCagrStackedWaterfall : Inherits CagrChartWrapper

    Friend Sub New(ByRef chart As Microsoft.Office.Interop.Excel.Chart)
        MyBase.New(chart)
    End Sub

    Private ReadOnly Property Pilars() As Microsoft.Office.Interop.Excel.Range
        Get
            Return OldStackedWaterfallBuilder.GetPilars(Chart)
        End Get
    End Property

    Protected Overrides ReadOnly Property NumberOfTimeIntervals() As Integer
        Get
            ' Non-zero pilars 10, 12 and 15 (with one zero) give 3 results, and therefore 2
            ' intervals.
            Return NumberOfIntermediaryResults() - 1
        End Get
    End Property

    Protected Overrides ReadOnly Property InitialValue() As Double
        Get

            Dim InitialPilar As Microsoft.Office.Interop.Excel.Range
            InitialPilar = Pilars.Item(1)

            Return InitialPilar.Value

        End Get
    End Property

    Protected Overrides Function InvertCagr() As Boolean
        ' Inverts when the all-negative status differs from the axis reversal. For example, all
        ' values negative with an unreversed axis gives Not (True = False) = True.
        Return Not HasOnlyNegativeValues() = IsYAxisReversed()
    End Function

    Protected Overrides ReadOnly Property FinalValue() As Double
        Get
            Dim sc As SeriesCollection
            sc = Chart.SeriesCollection

            Dim firstSeries As Series
            firstSeries = sc.Item(1)

            Dim FinalPilar As Microsoft.Office.Interop.Excel.Range
            ' The first series' x-value count is used as the index of the last pilar.
            FinalPilar = Pilars(firstSeries.XValues.length)

            Return FinalPilar.Value

        End Get
    End Property

    Friend Overrides Sub CreateOrUpdateCagr()
        ' Deleting first prevents a second CAGR from being stacked on the existing one.
        DeleteCagr()
        AddFlatCagr()
    End Sub

#Region "Helper functions"

    Private Function NumberOfIntermediaryResults() As Integer
        Dim counter As Integer = 0
        For Each pilar As Microsoft.Office.Interop.Excel.Range In Pilars
            If Not CDbl(pilar.Value) = 0 Then counter += 1
        Next
        Return counter
    End Function

    Private Function HasOnlyNegativeValues() As Boolean
        ' Only the second series is checked. Zeros are not positive, so an all-zero series also
        ' counts as only negative.
        Dim series2 As Series = CType(Chart.SeriesCollection, SeriesCollection).Item(2)

        Dim Values = series2.Values

        For i = 1 To Values.Length
            If Values(i) > 0 Then Return False
        Next

        Return True
    End Function
#End Region
End Class
End Namespace
