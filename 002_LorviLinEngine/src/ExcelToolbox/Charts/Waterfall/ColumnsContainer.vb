' Creates and keeps track of the helper worksheet columns behind a waterfall chart, and builds
' small formula pieces that read the chart's option cells. A caller builds it with a data source
' manager, a point count and a style library, then calls AddFixedColumns. That method asks the
' manager for one column per fixed header, each sized to the point count, and stores the returned
' ranges. Other chart code then reads those ranges, the grouped variation ranges and three single
' cells taken from the chart number and options columns. The IF helpers read cells that
' AddFixedColumns fills, so it has to run before them.
Imports LorviLin.Engine.Excel.Charts.Waterfall
Imports LorviLin.Engine.Excel.Charts.Waterfall.DataSourceManager
Imports LorviLin.Engine.Excel.Helpers
Imports LorviLin.Engine.ExcelToolbox.Formatting
Imports ExcelInterop = Microsoft.Office.Interop.Excel

Namespace ExcelToolbox.Charts.Waterfall
    ''' <summary>
    ''' Holds no worksheet data itself; it keeps references to ranges handed back by the injected
    ''' data source manager and exposes them to the rest of the waterfall builder.
    ''' </summary>
    Friend Class ColumnsContainer
        Private ReadOnly _dataSourceManager As IDataSourceManager
        Private ReadOnly _styleLibrary As StyleLibrary

        ''' <summary>
        ''' Only stores its arguments; no column is requested until AddFixedColumns runs, so every
        ''' range property is still Nothing right after construction.
        ''' </summary>
        Friend Sub New(ByVal dataSourceManager As IDataSourceManager, ByVal nbCategoryAxis As Integer, ByVal styleLibrary As StyleLibrary)
            Me._dataSourceManager = dataSourceManager
            Me._styleLibrary = styleLibrary
            Me._nbCategoryAxis = nbCategoryAxis
        End Sub

        ''' <summary>
        ''' Number of points requested for every column in AddFixedColumns; with 5 category points,
        ''' each fixed column spans 5 cells.
        ''' </summary>
        Private ReadOnly _nbCategoryAxis As Integer


        ''' <summary>
        ''' Each pair holds a readable name and a column id. GetHeader passes on only the id
        ''' (Item2), so editing the name string has no effect on the column that is created.
        ''' </summary>
        Private Shared ReadOnly Property ChartNumber As (String, Integer) = ("ChartNumber", 1)
        Private Shared ReadOnly Property ChartOptions As (String, Integer) = ("ChartOptions", 2)
        Private Shared ReadOnly Property CombinedData As (String, Integer) = ("CombinedData", 3)
        Private Shared ReadOnly Property CurrentTotal As (String, Integer) = ("CurrentTotal", 4)
        Private Shared ReadOnly Property IsAboveXAxis As (String, Integer) = ("IsAboveXAxis", 5)
        Private Shared ReadOnly Property IsCrossingFromBelowToAboveXAxis As (String, Integer) = ("IsCrossingFromBelowToAboveXAxis", 6)
        Private Shared ReadOnly Property IsCrossingFromAboveToBelowXAxis As (String, Integer) = ("IsCrossingFromAboveToBelowXAxis", 7)
        Private Shared ReadOnly Property IsCrossingXAxis As (String, Integer) = ("IsCrossingXAxis", 8)
        Private Shared ReadOnly Property CrossingCase As (String, Integer) = ("CrossingCase", 9)
        Private Shared ReadOnly Property Gap As (String, Integer) = ("Gap", 10)
        Private Shared ReadOnly Property Pillar As (String, Integer) = ("Pillar", 11)
        Private Shared ReadOnly Property PillarForCagrArrow As (String, Integer) = ("PillarForCagrArrow", 12)
        Private Shared ReadOnly Property TotalLabelPositionsAboveBar As (String, Integer) = ("TotalLabelPositionsAboveBar", 14)
        Private Shared ReadOnly Property TotalLabelPositionsBelowBar As (String, Integer) = ("TotalLabelPositionsBelowBar", 15)
        Private Shared ReadOnly Property TotalLabelDataAboveBar As (String, Integer) = ("TotalLabelDataAboveBar", 16)
        Private Shared ReadOnly Property TotalLabelDataBelowBar As (String, Integer) = ("TotalLabelDataBelowBar", 17)
        Private Shared ReadOnly Property NegativeDataSum As (String, Integer) = ("NegativeDataSum", 18)
        Private Shared ReadOnly Property PositiveDataSum As (String, Integer) = ("PositiveDataSum", 19)
        ''' <summary>
        ''' The Friend pairs from here through DataLabelPositions are not created by
        ''' AddFixedColumns; they are exposed so other code can turn them into headers with
        ''' GetHeader.
        ''' </summary>
        Friend Shared ReadOnly Property ConnectorYAxis As (String, Integer) = ("ConnectorYAxis", 20)
        Friend Shared ReadOnly Property Data As (String, Integer) = ("Data", 21)
        Friend Shared ReadOnly Property NegativeSeriesBeforeCurrent As (String, Integer) = ("NegativeSeriesBeforeCurrent", 22)
        Friend Shared ReadOnly Property PositiveSeriesBeforeCurrent As (String, Integer) = ("PositiveSeriesBeforeCurrent", 23)
        Friend Shared ReadOnly Property NegativeSeriesAboveXAxis As (String, Integer) = ("NegativeSeriesAboveXAxis", 24)
        Friend Shared ReadOnly Property PositiveSeriesBelowXAxis As (String, Integer) = ("PositiveSeriesBelowXAxis", 25)
        Friend Shared ReadOnly Property NegativeSeriesBelowXAxis As (String, Integer) = ("NegativeSeriesBelowXAxis", 26)
        Friend Shared ReadOnly Property PositiveSeriesAboveXAxis As (String, Integer) = ("PositiveSeriesAboveXAxis", 27)
        Friend Shared ReadOnly Property SeriesIsCrossing As (String, Integer) = ("SeriesIsCrossing", 28)
        Friend Shared ReadOnly Property DataLabelPositions As (String, Integer) = ("DataLabelPositions", 29)

        ''' <summary>
        ''' These six variation columns are created in AddFixedColumns, but callers reach them only
        ''' through the grouped VariationRanges object.
        ''' </summary>
        Private Shared ReadOnly Property VariationsNegativeAbove As (String, Integer) = ("VariationsNegativeAbove", 30)
        Private Shared ReadOnly Property VariationsPositiveAbove As (String, Integer) = ("VariationsPositiveAbove", 31)
        Private Shared ReadOnly Property VariationsNegativeBelow As (String, Integer) = ("VariationsNegativeBelow", 32)
        Private Shared ReadOnly Property VariationsPositiveBelow As (String, Integer) = ("VariationsPositiveBelow", 33)
        Private Shared ReadOnly Property PositiveVariationsLabelPositions As (String, Integer) = ("PositiveVariationsLabelPositions", 34)
        Private Shared ReadOnly Property NegativeVariationsLabelPositions As (String, Integer) = ("NegativeVariationsLabelPositions", 35)

        ''' <summary>
        ''' These constants repeat the ids stored in ChartOptions (2), PillarForCagrArrow (12) and
        ''' Data (21) so they can be used where a constant is required; changing one of those ids
        ''' means changing the matching constant too.
        ''' </summary>
        Friend Const OptionsColumnId As Integer = 2
        Friend Const PillarForCagrArrowColumnId As Integer = 12
        Friend Const DataColumnId As Integer = 21

        ''' <summary>
        ''' Kept private because callers only need its first two cells, which are published as
        ''' ConsolidatePillarsCell and ConsolidateVariationsCell.
        ''' </summary>
        Private _chartOptionsColumn As ExcelInterop.Range

        ''' <summary>
        ''' First and second cells of the options column, assigned at the end of AddFixedColumns;
        ''' the consolidate IF helpers put their addresses into formulas, so they throw a null
        ''' reference if read before a value is assigned.
        ''' </summary>
        Friend Property ConsolidatePillarsCell As ExcelInterop.Range
        Friend Property ConsolidateVariationsCell As ExcelInterop.Range


        ''' <summary>
        ''' Top cell of the chart number column, assigned together with the two option cells.
        ''' </summary>
        Friend Property ChartNumberCell As ExcelInterop.Range

        Private _isCrossingXAxisColumnRange As ExcelInterop.Range
        Private _crossingCaseColumnRange As ExcelInterop.Range
        Private _gapColumnRange As ExcelInterop.Range
        Private _totalLabelPositionsAboveBarRange As ExcelInterop.Range
        Private _totalLabelPositionsBelowBarRange As ExcelInterop.Range
        Private _totalLabelDataAboveBarRange As ExcelInterop.Range
        Private _totalLabelDataBelowBarRange As ExcelInterop.Range
        Private _negativeDataSumRange As ExcelInterop.Range
        Private _positiveDataSumRange As ExcelInterop.Range
        Private _variationRanges As VariationRanges

        Private _chartNumberRange As ExcelInterop.Range
        Private _combinedDataRange As ExcelInterop.Range
        Private _currentTotalRange As ExcelInterop.Range
        Private _isAboveXAxisRange As ExcelInterop.Range
        Private _isCrossingFromBelowToAboveXAxisRange As ExcelInterop.Range
        Private _isCrossingFromAboveToBelowXAxisRange As ExcelInterop.Range
        Private _pillarForCagrArrowRange As ExcelInterop.Range
        Private _pillarColumnRange As ExcelInterop.Range

        ''' <summary>
        ''' This and the following range properties can be read by other code but are set only
        ''' inside this class, by AddFixedColumns; each stays Nothing until that method has run.
        ''' </summary>
        Friend Overloads Property IsCrossingXAxisColumnRange As ExcelInterop.Range
            Get
                Return _isCrossingXAxisColumnRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _isCrossingXAxisColumnRange = value
            End Set
        End Property

        Friend Overloads Property CrossingCaseColumnRange As ExcelInterop.Range
            Get
                Return _crossingCaseColumnRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _crossingCaseColumnRange = value
            End Set
        End Property

        Friend Overloads Property GapColumnRange As ExcelInterop.Range
            Get
                Return _gapColumnRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _gapColumnRange = value
            End Set
        End Property

        Friend Overloads Property TotalLabelPositionsAboveBarRange As ExcelInterop.Range
            Get
                Return _totalLabelPositionsAboveBarRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _totalLabelPositionsAboveBarRange = value
            End Set
        End Property

        Friend Overloads Property TotalLabelPositionsBelowBarRange As ExcelInterop.Range
            Get
                Return _totalLabelPositionsBelowBarRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _totalLabelPositionsBelowBarRange = value
            End Set
        End Property

        Friend Overloads Property TotalLabelDataAboveBarRange As ExcelInterop.Range
            Get
                Return _totalLabelDataAboveBarRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _totalLabelDataAboveBarRange = value
            End Set
        End Property

        Friend Overloads Property TotalLabelDataBelowBarRange As ExcelInterop.Range
            Get
                Return _totalLabelDataBelowBarRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _totalLabelDataBelowBarRange = value
            End Set
        End Property

        Friend Overloads Property NegativeDataSumRange As ExcelInterop.Range
            Get
                Return _negativeDataSumRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _negativeDataSumRange = value
            End Set
        End Property

        Friend Overloads Property PositiveDataSumRange As ExcelInterop.Range
            Get
                Return _positiveDataSumRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _positiveDataSumRange = value
            End Set
        End Property

        Friend Overloads Property VariationRanges As VariationRanges
            Get
                Return _variationRanges
            End Get
            Private Set(value As VariationRanges)
                _variationRanges = value
            End Set
        End Property

        Friend Overloads Property ChartNumberRange As ExcelInterop.Range
            Get
                Return _chartNumberRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _chartNumberRange = value
            End Set
        End Property

        Friend Overloads Property CombinedDataRange As ExcelInterop.Range
            Get
                Return _combinedDataRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _combinedDataRange = value
            End Set
        End Property

        Friend Overloads Property CurrentTotalRange As ExcelInterop.Range
            Get
                Return _currentTotalRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _currentTotalRange = value
            End Set
        End Property

        Friend Overloads Property IsAboveXAxisRange As ExcelInterop.Range
            Get
                Return _isAboveXAxisRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _isAboveXAxisRange = value
            End Set
        End Property

        Friend Overloads Property IsCrossingFromBelowToAboveXAxisRange As ExcelInterop.Range
            Get
                Return _isCrossingFromBelowToAboveXAxisRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _isCrossingFromBelowToAboveXAxisRange = value
            End Set
        End Property

        Friend Overloads Property IsCrossingFromAboveToBelowXAxisRange As ExcelInterop.Range
            Get
                Return _isCrossingFromAboveToBelowXAxisRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _isCrossingFromAboveToBelowXAxisRange = value
            End Set
        End Property

        Friend Overloads Property PillarForCagrArrowRange As ExcelInterop.Range
            Get
                Return _pillarForCagrArrowRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _pillarForCagrArrowRange = value
            End Set
        End Property

        Friend Overloads Property PillarColumnRange As ExcelInterop.Range
            Get
                Return _pillarColumnRange
            End Get
            Private Set(value As ExcelInterop.Range)
                _pillarColumnRange = value
            End Set
        End Property

        ''' <summary>
        ''' Requests every fixed column from the manager in the order written here, each with
        ''' _nbCategoryAxis points, then derives the single-cell shortcuts. Calling it a second time
        ''' asks the manager for another full set and overwrites every stored reference with the new
        ''' ranges.
        ''' </summary>
        Friend Sub AddFixedColumns()

            ' The chart number column is created first, and its top cell becomes ChartNumberCell
            ' below.
            ChartNumberRange = AddColumnRange(_nbCategoryAxis, GetHeader(ChartNumber))
            _chartOptionsColumn = AddColumnRange(_nbCategoryAxis, GetHeader(ChartOptions))
            CombinedDataRange = AddColumnRange(_nbCategoryAxis, GetHeader(CombinedData))
            CurrentTotalRange = AddColumnRange(_nbCategoryAxis, GetHeader(CurrentTotal))
            IsAboveXAxisRange = AddColumnRange(_nbCategoryAxis, GetHeader(IsAboveXAxis))
            IsCrossingFromBelowToAboveXAxisRange = AddColumnRange(_nbCategoryAxis, GetHeader(IsCrossingFromBelowToAboveXAxis))
            IsCrossingFromAboveToBelowXAxisRange = AddColumnRange(_nbCategoryAxis, GetHeader(IsCrossingFromAboveToBelowXAxis))
            IsCrossingXAxisColumnRange = AddColumnRange(_nbCategoryAxis, GetHeader(IsCrossingXAxis))
            CrossingCaseColumnRange = AddColumnRange(_nbCategoryAxis, GetHeader(CrossingCase))
            GapColumnRange = AddColumnRange(_nbCategoryAxis, GetHeader(Gap))
            PillarColumnRange = AddColumnRange(_nbCategoryAxis, GetHeader(Pillar))
            PillarForCagrArrowRange = AddColumnRange(_nbCategoryAxis, GetHeader(PillarForCagrArrow))
            TotalLabelPositionsAboveBarRange = AddColumnRange(_nbCategoryAxis, GetHeader(TotalLabelPositionsAboveBar))
            TotalLabelPositionsBelowBarRange = AddColumnRange(_nbCategoryAxis, GetHeader(TotalLabelPositionsBelowBar))
            TotalLabelDataAboveBarRange = AddColumnRange(_nbCategoryAxis, GetHeader(TotalLabelDataAboveBar))
            TotalLabelDataBelowBarRange = AddColumnRange(_nbCategoryAxis, GetHeader(TotalLabelDataBelowBar))
            NegativeDataSumRange = AddColumnRange(_nbCategoryAxis, GetHeader(NegativeDataSum))
            PositiveDataSumRange = AddColumnRange(_nbCategoryAxis, GetHeader(PositiveDataSum))

            ' The six variation columns are held in locals only long enough to be bundled into one
            ' VariationRanges object.
            Dim variationsNegativeAboveRange As ExcelInterop.Range = AddColumnRange(_nbCategoryAxis, GetHeader(VariationsNegativeAbove))
            Dim variationsPositiveAboveRange As ExcelInterop.Range = AddColumnRange(_nbCategoryAxis, GetHeader(VariationsPositiveAbove))
            Dim variationsNegativeBelowRange As ExcelInterop.Range = AddColumnRange(_nbCategoryAxis, GetHeader(VariationsNegativeBelow))
            Dim variationsPositiveBelowRange As ExcelInterop.Range = AddColumnRange(_nbCategoryAxis, GetHeader(VariationsPositiveBelow))
            Dim positiveVariationsLabelPositionsRange As ExcelInterop.Range = AddColumnRange(_nbCategoryAxis, GetHeader(PositiveVariationsLabelPositions))
            Dim negativeVariationsLabelPositionsRange As ExcelInterop.Range = AddColumnRange(_nbCategoryAxis, GetHeader(NegativeVariationsLabelPositions))

            ' The VariationRanges constructor receives positive-below, negative-below,
            ' positive-above, negative-above, then positive and negative label positions. This
            ' differs from the creation order above, so a changed or added column must go into the
            ' argument slot that matches its meaning, not its creation position.
            VariationRanges = New VariationRanges(variationsPositiveBelowRange, variationsNegativeBelowRange, variationsPositiveAboveRange, variationsNegativeAboveRange, positiveVariationsLabelPositionsRange, negativeVariationsLabelPositionsRange)

            ' Cells(1) is the top cell of the column range handed back by the manager.
            ChartNumberCell = ChartNumberRange.Cells(1)
            ' The pillar consolidation flag is read from the first cell of the options column and
            ' the variation flag from the second. With 3 category points the options column spans
            ' three cells, and these are its first two.
            ConsolidatePillarsCell = _chartOptionsColumn.Cells(1)
            ConsolidateVariationsCell = _chartOptionsColumn.Cells(2)

        End Sub

        ''' <summary>
        ''' Every column goes through the injected manager, so the manager alone decides where on
        ''' the sheet each requested column is placed.
        ''' </summary>
        Private Function AddColumnRange(ByVal numberPoints As Integer, ByVal header As Header) As ExcelInterop.Range
            Return _dataSourceManager.AddColumnRange(numberPoints, header)
        End Function

        ''' <summary>
        ''' Range.Address with default arguments gives an absolute reference such as $B$2. The
        ''' condition therefore keeps pointing at the option cell wherever the resulting formula is
        ''' written; both branch values go to ExcelFormulasHelper.IfFormula unchanged.
        ''' </summary>
        Public Function IfConsolidatePillarsFormula(ByVal valIfTrue As Object, ByVal valIfFalse As Object) As String
            Return ExcelFormulasHelper.IfFormula(ConsolidatePillarsCell.Address, valIfTrue, valIfFalse)
        End Function

        Public Function IfConsolidateVariationsFormula(ByVal valIfTrue As Object, ByVal valIfFalse As Object) As String
            Return ExcelFormulasHelper.IfFormula(ConsolidateVariationsCell.Address, valIfTrue, valIfFalse)
        End Function


        ''' <summary>
        ''' Unlike the two helpers above, no IF formula is built here. The choice is made now, from
        ''' the active style's chart format, and one of the two arguments is returned as is. Cells
        ''' filled from the result keep that value if the style changes later, until they are
        ''' written again.
        ''' </summary>
        Public Function IfDisplayLabelsAboveAndBelowBarsFormula(ByVal valIfTrue As Object, ByVal valIfFalse As Object) As String
            Dim chartStyle As ChartStyle = _styleLibrary.ActiveStyle.ChartFormat
            If chartStyle.DisplayWaterfallLabelsAboveAndBelowBars Then Return valIfTrue
            Return valIfFalse
        End Function

        ''' <summary>
        ''' Only the id part of the pair is used. For example, GetHeader(Gap) yields a header with
        ''' column id 10, and the name "Gap" is dropped.
        ''' </summary>
        Friend Shared Function GetHeader(nameIdPair As (String, Integer)) As Header
            Return New Header().WithColumnId(nameIdPair.Item2)
        End Function
    End Class
End Namespace
