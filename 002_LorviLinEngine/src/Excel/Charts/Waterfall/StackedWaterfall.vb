Imports LorviLin.Engine.ExcelToolbox.Charts.Waterfall
Imports ExcelInterop = Microsoft.Office.Interop.Excel

Namespace Excel.Charts.Waterfall
    ''' <summary>
    ''' Reads and changes a stacked waterfall through the block of data it is drawn from: the block's
    ''' header row names each column ("Col id.series.name", as ColumnsContainer writes it), the
    ''' options column holds the consolidate-pillars flag in its first cell and the
    ''' consolidate-variations flag in its second, and the chart's series read the block's rows.
    ''' </summary>
    Public NotInheritable Class StackedWaterfall
        Private Sub New()
        End Sub

        Public Shared Function DataSourceExists(chart As ExcelInterop.Chart) As Boolean
            Return FindColumn(chart, ColumnsContainer.OptionsColumnId) IsNot Nothing
        End Function

        Public Shared Function GetOptions(chart As ExcelInterop.Chart) As StackedWaterfallOptions
            Dim options = FindColumn(chart, ColumnsContainer.OptionsColumnId)
            Return New StackedWaterfallOptions() With {
                .ConsolidatePillars = ReadFlag(options, 1),
                .ConsolidateVariations = ReadFlag(options, 2)}
        End Function

        ''' <summary>The variations flag has a cell of its own only when the block has two rows or more.</summary>
        Public Shared Function SupportsEditingConsolidateVariations(chart As ExcelInterop.Chart) As Boolean
            Dim options = FindColumn(chart, ColumnsContainer.OptionsColumnId)
            Return options IsNot Nothing AndAlso options.Cells.Count > 1
        End Function

        Public Shared Sub SetConsolidatePillars(chart As ExcelInterop.Chart, value As Boolean)
            WriteFlag(chart, 1, value)
        End Sub

        Public Shared Sub SetConsolidateVariations(chart As ExcelInterop.Chart, value As Boolean)
            WriteFlag(chart, 2, value)
        End Sub

        ''' <summary>One data column: the chart stacks a single series.</summary>
        Public Shared Function HasOnlyOneDataSeries(chart As ExcelInterop.Chart) As Boolean
            Return CountColumns(chart, ColumnsContainer.DataColumnId) = 1
        End Function

        ''' <summary>The pillars the CAGR arrow runs between, one cell per category.</summary>
        Public Shared Function GetPillarsRange(chart As ExcelInterop.Chart) As ExcelInterop.Range
            Return FindColumn(chart, ColumnsContainer.PillarForCagrArrowColumnId)
        End Function

        Private Shared Function ReadFlag(options As ExcelInterop.Range, index As Integer) As Boolean
            If options Is Nothing OrElse options.Cells.Count < index Then Return False
            Dim value = DirectCast(options.Cells(index), ExcelInterop.Range).Value
            Return value IsNot Nothing AndAlso CBool(value)
        End Function

        ''' <summary>The chart's formulas read the flag, so writing it and recalculating redraws the chart.</summary>
        Private Shared Sub WriteFlag(chart As ExcelInterop.Chart, index As Integer, value As Boolean)
            Dim options = FindColumn(chart, ColumnsContainer.OptionsColumnId)
            If options Is Nothing OrElse options.Cells.Count < index Then Return
            DirectCast(options.Cells(index), ExcelInterop.Range).Value = value
            options.Worksheet.Calculate()
        End Sub

        ''' <summary>
        ''' The data cells (below the header) of the first column of the block whose header carries
        ''' the column id; Nothing when the chart reads no block or the block has no such column.
        ''' </summary>
        Private Shared Function FindColumn(chart As ExcelInterop.Chart, columnId As Integer) As ExcelInterop.Range
            Return FindColumns(chart, columnId).FirstOrDefault()
        End Function

        Private Shared Function CountColumns(chart As ExcelInterop.Chart, columnId As Integer) As Integer
            Return FindColumns(chart, columnId).Count()
        End Function

        Private Shared Iterator Function FindColumns(chart As ExcelInterop.Chart, columnId As Integer) As IEnumerable(Of ExcelInterop.Range)
            Dim data = GetFirstSeriesRange(chart)
            If data Is Nothing OrElse data.Row < 2 Then Return
            Dim sheet = data.Worksheet
            Dim headerRow = data.Row - 1
            Dim rows = data.Rows.Count
            Dim headerBeginning = Header.GetHeaderBeginning(columnId.ToString())
            Dim lastColumn = CInt(DirectCast(sheet.Cells(headerRow, sheet.Columns.Count), ExcelInterop.Range).End(ExcelInterop.XlDirection.xlToLeft).Column)
            For column = 1 To lastColumn
                Dim headerText = TryCast(DirectCast(sheet.Cells(headerRow, column), ExcelInterop.Range).Value, String)
                If headerText IsNot Nothing AndAlso headerText.StartsWith(headerBeginning, StringComparison.Ordinal) Then
                    Yield sheet.Range(sheet.Cells(headerRow + 1, column), sheet.Cells(headerRow + rows, column))
                End If
            Next
        End Function

        ''' <summary>The cells the chart's first series reads, from its SERIES formula.</summary>
        Private Shared Function GetFirstSeriesRange(chart As ExcelInterop.Chart) As ExcelInterop.Range
            Try
                Dim collection = DirectCast(chart.SeriesCollection(), ExcelInterop.SeriesCollection)
                If collection.Count = 0 Then Return Nothing
                Dim formula = DirectCast(collection.Item(1), ExcelInterop.Series).Formula
                Dim arguments = SplitSeriesArguments(formula)
                If arguments.Count < 3 OrElse String.IsNullOrEmpty(arguments(2)) Then Return Nothing
                Return chart.Application.Range(arguments(2))
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>The arguments of =SERIES(name, categories, values, order), commas inside quotes kept.</summary>
        Private Shared Function SplitSeriesArguments(formula As String) As List(Of String)
            Dim arguments As New List(Of String)
            Dim open = formula.IndexOf("("c)
            Dim close = formula.LastIndexOf(")"c)
            If open < 0 OrElse close <= open Then Return arguments
            Dim current As New Text.StringBuilder()
            Dim quoted = False
            For Each character In formula.Substring(open + 1, close - open - 1)
                If character = "'"c Then quoted = Not quoted
                If character = ","c AndAlso Not quoted Then
                    arguments.Add(current.ToString().Trim())
                    current.Clear()
                Else
                    current.Append(character)
                End If
            Next
            arguments.Add(current.ToString().Trim())
            Return arguments
        End Function
    End Class
End Namespace
