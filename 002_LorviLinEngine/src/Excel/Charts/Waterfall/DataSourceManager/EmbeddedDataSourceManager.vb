' Keeps a waterfall chart's intermediary data in a block of rows inserted into a worksheet the
' user picks. InitializeDataSource must succeed first. It fixes the sheet, the top-left cell, the
' last row and a new GUID, inserts the header, data and footer rows, writes the footer label and
' collapses a row group. AddColumnRange then hands out one column per call, left to right.
' GetComputedRange spans from the top-left cell to the last row of the last column handed out.
' SetDestinationChartShape rewrites the footer once the chart's name is known.
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Excel.Charts.Waterfall.DataSourceManager
Imports LorviLin.Engine.Excel.Tools
Imports LorviLin.Engine.ExcelToolbox.Charts.Waterfall
Imports LorviLin.Engine.Tools.Extensions

Namespace Excel.Charts.Waterfall.DataSourceManager
Class EmbeddedDataSourceManager
	Implements IDataSourceManager

	Private ReadOnly _application As Microsoft.Office.Interop.Excel.Application

	Private _maxNumberOfRowsIncludingHeaderAndFooter As Integer
	Private _topLeftCellRowNumber As Integer
	Private _topLeftCellColumnNumber As Integer
	Private _sheet As Microsoft.Office.Interop.Excel.Worksheet
	''' <summary>
	''' Next column that AddColumnRange will use; it starts at the top-left column and grows by one
	''' per call.
	''' </summary>
	Private _firstAvailableColumnIndex As Integer

	Private Const HeaderNumberOfRows As Integer = 1
	Private _lastRowNumber As Integer
	Private _footerCell As Microsoft.Office.Interop.Excel.Range
	Private Const FooterNumberOfRows As Integer = 1

	Private _chartGuid As Guid
	Private _chartName As String

	Private ReadOnly Property HeaderRow As Microsoft.Office.Interop.Excel.Range
		Get
			Return TopLeftCell.EntireRow
		End Get
	End Property

	Private ReadOnly Property TopLeftCell As Microsoft.Office.Interop.Excel.Range
		Get
			Return _sheet.Cells(_topLeftCellRowNumber, _topLeftCellColumnNumber)
		End Get
	End Property

	Friend Sub New(application As Microsoft.Office.Interop.Excel.Application)
		_application = application
	End Sub

	''' <summary>
	''' Selects a new free range within a worksheet to use as a data source for the waterfall chart.
	''' It leaves exactly 1 row above before the selected cell
	''' </summary>
	Friend Function InitializeDataSource(maxNumberOfDataRows As Integer) As Boolean Implements IDataSourceManager.InitializeDataSource
		Dim TopLeftCell = PromptUserForDataLocation()
		If TopLeftCell Is Nothing Then Return False

		' A new GUID for each data source; it appears in the footer text and is what
		' GetCurrentChartNumber returns.
		_chartGuid = Guid.NewGuid()

		_maxNumberOfRowsIncludingHeaderAndFooter = maxNumberOfDataRows + HeaderNumberOfRows + FooterNumberOfRows
		_topLeftCellRowNumber = TopLeftCell.Row
		_topLeftCellColumnNumber = TopLeftCell.Column
		_firstAvailableColumnIndex = _topLeftCellColumnNumber
		' Example: 10 data rows give 10 + 1 + 1 = 12 rows; with the top-left cell in row 5, the
		' last row is 5 + 12 - 1 = 16.
		_lastRowNumber = _topLeftCellRowNumber + _maxNumberOfRowsIncludingHeaderAndFooter - 1

		Dim Range = TopLeftCell.InsertMultipleRowsAbove(_maxNumberOfRowsIncludingHeaderAndFooter)

		Dim FooterRowNumber = Range(Range.Count).Row
		_footerCell = _sheet.Cells(FooterRowNumber, _topLeftCellColumnNumber)
		UpdateFooterCellText()

		'Add a group for all rows except the header
		Dim GroupRange = Range.Resize(Range.Rows.Count - 1)
		' Groups and collapses every row of the inserted range except its last one, which is the
		' row the footer cell was taken from above.
		GroupRange.GroupAndCollapse()

		Return True
	End Function

	Public Sub SetDestinationChartShape(chartShape As Microsoft.Office.Interop.Excel.Shape) Implements IDataSourceManager.SetDestinationChartShape
		_chartName = chartShape.Name

		' Until this is called, the chart name in the footer text is Nothing.
		UpdateFooterCellText()
	End Sub

	Private Sub UpdateFooterCellText()
		_footerCell.Value = String.Format(Messages.Instance.Excel.Waterfall.IntermediaryWaterfallData,
		                                  _chartName,
		                                  _chartGuid.ToString())
	End Sub
	''' <summary>
	''' Adds an empty block of cells where the new points should be added.
	''' </summary>
	Public Function AddColumnRange(numberPoints As Integer, header As Header) As Microsoft.Office.Interop.Excel.Range Implements IDataSourceManager.AddColumnRange
		' HeaderRow is an entire sheet row, so the column index here is the sheet column number.
		Dim HeaderCell = HeaderRow.Cells(_firstAvailableColumnIndex, Reflection.Missing.Value)
		HeaderCell.Value = header.GetHeader()

		' Example: with the top-left cell at C5, a first call with 10 points writes the header
		' into C5 and returns C6:C15; the next call uses column D.
		Dim FromRow = _topLeftCellRowNumber + HeaderNumberOfRows
		Dim FromCell = _sheet.Cells(FromRow, _firstAvailableColumnIndex)
		Dim ToCell = _sheet.Cells(FromRow + numberPoints - 1, _firstAvailableColumnIndex)

		_firstAvailableColumnIndex += 1

		Return _sheet.Range(FromCell, ToCell)
	End Function

	Public Function GetComputedRange() As Microsoft.Office.Interop.Excel.Range Implements IDataSourceManager.GetComputedRange
		Dim LastCell = _sheet.Cells(_lastRowNumber, _firstAvailableColumnIndex - 1)

		Return Global.LorviLin.Engine.Engine.Excel.Application.Range(TopLeftCell, LastCell)
	End Function


	''' <summary>Prompts the user for a new top left cell location.</summary>
	''' <returns>Reference of the user selected cell.</returns>
	Private Function PromptUserForDataLocation() As Microsoft.Office.Interop.Excel.Range
		Dim prompt As New CellReferencePromptViewModel(Messages.Instance.Excel.Waterfall.PleaseSelectTopLeftPosition, _application)

		Dim CandidateSheet = _application.TryGetActiveSheet()

		If CandidateSheet IsNot Nothing Then prompt = prompt.WithInitialValueSetTo(CandidateSheet.Range("A1"))
		Dim PromptWindow As New CellReferencePrompt(prompt)
		PromptWindow.SaferShowDialogWithOwner()

		_sheet = prompt.Worksheet

		' If the prompt yields no worksheet, the result is Nothing and InitializeDataSource
		' returns False before any GUID or row is created.
		Return _sheet?.TryGetCell(prompt.CellReference)
	End Function

	Public Function GetCurrentChartNumber() As String Implements IDataSourceManager.GetCurrentChartNumber
		Return _chartGuid.ToString
	End Function
End Class
End Namespace
