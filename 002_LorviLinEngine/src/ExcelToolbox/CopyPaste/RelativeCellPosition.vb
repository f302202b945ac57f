' An immutable 1-based row and column offset of a cell inside a range, so (1, 1) is the range's
' top-left cell. This matches the indexing of Range.Cells.
Namespace ExcelToolbox.CopyPaste
	Public Structure RelativeCellPosition
		Public ReadOnly Row As Integer
		Public ReadOnly Column As Integer

		Public Sub New(row As Integer, column As Integer)
			Me.Row = row
			Me.Column = column
		End Sub

		Public Overrides Function ToString() As String
			Return $"({Row}, {Column})"
		End Function

		Public Shared Function FromCell(
				cell As Microsoft.Office.Interop.Excel.Range,
				rangeTopRow As Integer,
				rangeLeftmostColumn As Integer
			) As RelativeCellPosition
			' The + 1 keeps the result 1-based. A cell on the range's top row gets relative row 1.
			Dim relativeRow = cell.Row - rangeTopRow + 1
			Dim relativeColumn = cell.Column - rangeLeftmostColumn + 1
			Return New RelativeCellPosition(relativeRow, relativeColumn)
		End Function
	End Structure
End Namespace
