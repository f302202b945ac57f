' Copies number formats from a source range onto the current selection, one cell at a time. When
' the selection is larger than the source, the source is tiled across it. The selection is taken
' and the source's size is cached when the object is built, so it must be built after the user has
' chosen the destination. Only numeric source cells whose format is neither text nor General pass
' their format on. Every other destination cell keeps its own format.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.CopyPaste.Format
	Public Class NumberFormatCopyPaste
		Private ReadOnly _application As Application
		Private ReadOnly _sourceRange As Microsoft.Office.Interop.Excel.Range
		Private ReadOnly _selectedRange As Microsoft.Office.Interop.Excel.Range
		Private ReadOnly _sourceRangeRowsCount As Integer
		Private ReadOnly _sourceRangeColumnsCount As Integer

		Public Sub New(application As Application, sourceRange As Microsoft.Office.Interop.Excel.Range)
			_application = application
			_sourceRange = sourceRange
			' The selection is read once here, so changing it later does not change where
			' PasteNumberFormat writes.
			_selectedRange = TryCast(_application.Selection, Microsoft.Office.Interop.Excel.Range)
			_sourceRangeRowsCount = _sourceRange.Rows.Count
			_sourceRangeColumnsCount = _sourceRange.Columns.Count
		End Sub

		Public Sub PasteNumberFormat()
			ExcelHelper.ThrowIfRangesAreNonContinuous(_selectedRange, _sourceRange)

			Dim selectedRangeColumnsCount = _selectedRange.Columns.Count
			Dim selectedRangeRowsCount = _selectedRange.Rows.Count

			' Each destination cell is visited, and GetCorrespondingSourceCell wraps the indices
			' so a smaller source repeats across the selection.
			For columnIndex = 1 To selectedRangeColumnsCount
				For rowIndex = 1 To selectedRangeRowsCount
					Dim destinationCell = CType(_selectedRange.Cells(rowIndex, columnIndex), Microsoft.Office.Interop.Excel.Range)
					Dim sourceCell = GetCorrespondingSourceCell(rowIndex, columnIndex)

					If IsNumeric(sourceCell.Value) Then 'We don't copy paste the number format unless we copy a number
						' Text ("@") and General formats are skipped, so the destination keeps its
						' format instead of losing it to a plain one.
						If Not IsTextNumberFormat(sourceCell) AndAlso Not IsGeneralNumberFormat(sourceCell) Then
							destinationCell.SetNumberFormat(sourceCell.NumberFormat) 'Copy paste the number format
						End If
					End If
				Next
			Next
		End Sub

		Private Function IsTextNumberFormat(selectedRange As Microsoft.Office.Interop.Excel.Range) As Boolean
			Return selectedRange.NumberFormat.ToString() = "@"
		End Function

		Private Function IsGeneralNumberFormat(selectedRange As Microsoft.Office.Interop.Excel.Range) As Boolean
			Return selectedRange.NumberFormat.ToString() = "General"
		End Function

		Private Function GetCorrespondingSourceCell(rowIndex As Integer, columnIndex As Integer) As Microsoft.Office.Interop.Excel.Range
			Dim sourceRow = DestinationIndexToSourceIndex(rowIndex, _sourceRangeRowsCount)
			Dim sourceColumn = DestinationIndexToSourceIndex(columnIndex, _sourceRangeColumnsCount)
			Return CType(_sourceRange.Cells(sourceRow, sourceColumn), Microsoft.Office.Interop.Excel.Range)
		End Function

		''' <summary>
		''' Maps a 1-based destination index onto the source by wrapping. With a source count of 2,
		''' destination indices 1, 2, 3, 4 and 5 map to 1, 2, 1, 2 and 1. For example, 5 gives ((5 -
		''' 1) Mod 2) + 1 = 1.
		''' </summary>
		Private Shared Function DestinationIndexToSourceIndex(destinationIndex As Integer, sourceCount As Integer) As Integer
			'Not 0-based but 1-based so we decrement the destination cell before taking the modulo and increment after
			Return ((destinationIndex - 1) Mod sourceCount) + 1
		End Function
	End Class
End Namespace
