' Copies row heights from a source range onto rows starting at the current selection. The
' selection is captured when the object is built. PasteRowHeights first checks that the rows fit
' on the sheet. It then registers an undo entry, which the user may decline, and only after that
' changes the heights. A smaller source is repeated down the destination rows.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Engine.ExcelToolbox.Undo.UndoEntries
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.CopyPaste.Format
	Public Class RowHeightCopyPaste
		Private ReadOnly _application As Application
		Private ReadOnly _sourceRange As Microsoft.Office.Interop.Excel.Range
		Private ReadOnly _selectedRange As Microsoft.Office.Interop.Excel.Range

		Public Sub New(application As Application, sourceRange As Microsoft.Office.Interop.Excel.Range)
			_application = application
			_sourceRange = sourceRange
			_selectedRange = TryCast(_application.Selection, Microsoft.Office.Interop.Excel.Range)
		End Sub

		Public Sub PasteRowHeights(actionName As String)
			Dim sourceRowCount = _sourceRange.Rows.Count

			' When AreBothRangesProportional returns True, every selected row is filled. Otherwise
			' exactly as many rows as the source has are pasted.
			Dim selectedRowCount = If(ExcelHelper.AreBothRangesProportional(_selectedRange, _sourceRange), _selectedRange.Rows.Count, sourceRowCount)
			Dim rowCountOnWorksheet = _selectedRange.Worksheet.Rows.Count

			'We check that the rows we paste to fit on the worksheet
			If (_selectedRange.Row + selectedRowCount - 1) > rowCountOnWorksheet Then
				Throw New ErrorMessageException(Messages.Instance.Excel.SourceRangeIsTooLargeForDestination)
			End If

			' If the user declines the size confirmation, nothing is registered and no height is
			' changed.
			If Not RegisterUndoEntry(actionName) Then
				Exit Sub
			End If

			For rowNumberIterator = 0 To selectedRowCount - 1
				' Setting RowHeight on any cell changes its whole row, so only column 1 of each
				' row is used.
				Dim destinationRowCell = CType(_selectedRange.Cells(rowNumberIterator + 1, 1), Microsoft.Office.Interop.Excel.Range)
				' The source row wraps. With 3 source rows, iterator 4 gives 4 Mod 3 + 1 = 2.
				Dim sourceRowCell = CType(_sourceRange.Cells(rowNumberIterator Mod sourceRowCount + 1, 1), Microsoft.Office.Interop.Excel.Range)
				destinationRowCell.RowHeight = sourceRowCell.RowHeight
			Next
		End Sub

		Private Function RegisterUndoEntry(actionName As String) As Boolean
			' The saved undo range starts at the selection's top-left cell and runs down as many
			' rows as the source has, in a single column.
			Dim topLeftDestinationCell = CType(_selectedRange.Worksheet.Cells(_selectedRange.Row, _selectedRange.Column), Microsoft.Office.Interop.Excel.Range)
			Dim topRightDestinationCell = topLeftDestinationCell.Offset(_sourceRange.Rows.Count - 1)
			Dim destinationRangeAddress = _selectedRange.Worksheet.Range(topLeftDestinationCell, topRightDestinationCell)

			Dim undoEntry = New RangeUndoEntry(actionName, _sourceRange.ParentWorkbook(), destinationRangeAddress, True, True, True)
			If Not undoEntry.UserContinueRangeSizeConfirmation Then
				Return False
			End If

			UndoManager.Register(undoEntry)
			Return True
		End Function
	End Class
End Namespace
