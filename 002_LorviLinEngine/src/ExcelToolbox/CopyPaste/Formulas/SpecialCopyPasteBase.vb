' A template for pasting a source range onto a destination in several steps. The copy is followed
' by a rewrite of the formulas that the subclass supplies. PasteSpecial checks that both ranges
' are contiguous and works out the destination block, which always has the source's size. It
' registers an undo entry, which the user may decline, and records the source formulas by their
' position relative to the source's top-left cell. Only then does it paste everything through the
' clipboard. Last, it writes the formulas returned by GetUpdatedFormulasByPosition into the same
' relative cells of the destination.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Helpers
Imports LorviLin.Engine.ExcelToolbox.Undo
Imports LorviLin.Engine.ExcelToolbox.Undo.UndoEntries
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.CopyPaste.Formulas
	Public MustInherit Class SpecialCopyPasteBase
		Protected ReadOnly Source As Microsoft.Office.Interop.Excel.Range
		Private Property Destination As Microsoft.Office.Interop.Excel.Range

		Public Sub New(source As Microsoft.Office.Interop.Excel.Range, destination As Microsoft.Office.Interop.Excel.Range)
			Me.Source = source
			Me.Destination = destination
		End Sub

		''' <param name="actionName">undo stack label</param>
		Public Sub PasteSpecial(actionName As String)
			ExcelHelper.ThrowIfRangesAreNonContinuous(Destination, Source)

			' The block is computed before the undo entry so that the saved range is exactly the
			' one the paste overwrites.
			Dim entireDestinationRange = DetermineEntireDestinationRange(Destination)

			If Not RegisterUndoEntry(entireDestinationRange, actionName) Then
				Exit Sub
			End If

			'Saving the formulas which will be copied to the matching cell
			Dim sourceFormulaCells = GetFormulaByRelativeCellPositions(Source)

			' This goes through the system clipboard, so it replaces whatever the user had copied.
			Source.Copy()
			Dim pasteResult As Object = entireDestinationRange.PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
			If Not CBool(pasteResult) Then
				Throw New Exception($"unexpected exception in {NameOf(PasteSpecial)}")
			End If

			' After PasteSpecial, Excel selects what it pasted, and that selection is compared
			' with the range the undo entry saved.
			Dim pastedRange = CType(entireDestinationRange.Application.Selection, Microsoft.Office.Interop.Excel.Range)
			If pastedRange.Address <> entireDestinationRange.Address Then
				Log.Error("The saved range is different from the pasted range, undo may not work properly", Nothing)
			End If

			ModifyPastedValues(entireDestinationRange, sourceFormulaCells)
		End Sub

		Private Sub ModifyPastedValues(resizedDestination As Microsoft.Office.Interop.Excel.Range, sourceFormulaCells As Dictionary(Of RelativeCellPosition, String))
			Dim updatedFormulas = GetUpdatedFormulasByPosition(sourceFormulaCells)
			' Positions are 1-based relative to the top-left cell, so they index
			' resizedDestination.Cells directly. Cells not in the map keep what the paste put
			' there.
			For Each position In updatedFormulas.Keys
				Dim cell = CType(resizedDestination.Cells(position.Row, position.Column), Microsoft.Office.Interop.Excel.Range)
				cell.Formula = updatedFormulas(position)
			Next
		End Sub

		Private Function RegisterUndoEntry(rangeToSave As Microsoft.Office.Interop.Excel.Range, actionName As String) As Boolean
			Dim undoEntry = New RangeUndoEntry(
				actionName,
				Source.ParentWorkbook(),
				rangeToSave,
				True,
				False,
				False)
			If Not undoEntry.UserContinueRangeSizeConfirmation Then
				Return False
			End If

			UndoManager.Register(undoEntry)
			Return True
		End Function

		Private Function DetermineEntireDestinationRange(resizedDestination As Microsoft.Office.Interop.Excel.Range) As Microsoft.Office.Interop.Excel.Range
			Dim worksheet = resizedDestination.Worksheet
			Dim topLeftDestinationCell = worksheet.Cells(resizedDestination.Row, resizedDestination.Column)
			' The sheet bounds are checked against the larger of the destination and source
			' extents. Example: destination C3:F10 with a 3x2 source gives bottom row max(10, 5) =
			' 10 and right column max(6, 4) = 6.
			Dim bottomRowOfEntireDestinationRange = Math.Max(resizedDestination.Row + resizedDestination.Rows.Count - 1, resizedDestination.Row + Source.Rows.Count - 1)
			Dim rightmostColumnOfEntireDestinationRange = Math.Max(resizedDestination.Column + resizedDestination.Columns.Count - 1, resizedDestination.Column + Source.Columns.Count - 1)
			Dim worksheetRows = worksheet.Cells.Rows.Count
			Dim worksheetColumns = worksheet.Cells.Columns.Count

			If bottomRowOfEntireDestinationRange > worksheetRows OrElse rightmostColumnOfEntireDestinationRange > worksheetColumns Then
				'The entire destination range would go beyond the worksheet
				Throw New ErrorMessageException(Messages.Instance.Excel.SourceRangeIsTooLargeForDestination)
			End If

			Dim bottomRightDestinationCell = worksheet.Cells(bottomRowOfEntireDestinationRange, rightmostColumnOfEntireDestinationRange)

			Dim destinationRangeAddress = worksheet.Range(topLeftDestinationCell, bottomRightDestinationCell)
			' The result always takes the source's size, anchored at the destination's top-left
			' cell. In the example above that is C3:D5.
			Return destinationRangeAddress.Resize(Source.Rows.Count, Source.Columns.Count)
		End Function

		Private Shared Function GetFormulaByRelativeCellPositions(range As Microsoft.Office.Interop.Excel.Range) As Dictionary(Of RelativeCellPosition, String)
			Dim row = range.Row
			Dim column = range.Column
			' A multi-cell source uses SpecialCells. A single cell is checked directly with
			' HasFormula instead.
			If range.Count <> 1 Then
				Dim formulas = TryGetFormulaCells(range)
				Return FormulaByRelativePosition(formulas, row, column)
			Else
				'Special handling of single cell ranges as they behave differently
				If CBool(range.HasFormula) Then
					Return FormulaByRelativePosition(New List(Of Microsoft.Office.Interop.Excel.Range) From {range}, row, column)
				End If

				Return New Dictionary(Of RelativeCellPosition, String)()
			End If
		End Function

		<DebuggerNonUserCode>
		Private Shared Function TryGetFormulaCells(range As Microsoft.Office.Interop.Excel.Range) As List(Of Microsoft.Office.Interop.Excel.Range)
			Try
				Return range.SpecialCells(XlCellType.xlCellTypeFormulas).ToList()
			Catch
				Return New List(Of Microsoft.Office.Interop.Excel.Range)()
			End Try
		End Function

		'''<param name="topRow">the smallest row of the copied range</param>
		'''<param name="leftmostColumn">the smallest column of the copied range</param>
		Private Shared Function FormulaByRelativePosition(
			specialCells As List(Of Microsoft.Office.Interop.Excel.Range),
			topRow As Integer,
			leftmostColumn As Integer
		) As Dictionary(Of RelativeCellPosition, String)
			' Each cell gives a distinct key, so ToDictionary sees no duplicates. Example: with
			' the source top-left at B2, cell C4 maps to (3, 2).
			Return specialCells.ToDictionary(Function(cell) RelativeCellPosition.FromCell(cell, topRow, leftmostColumn), Function(cell) CStr(cell.Formula))
		End Function

		''' <param name="formulaCells">A map of the relatively positioned cells containing the formulas</param>
		''' <returns>A map of the relatively positioned cells with the updated formulas</returns>
		Protected MustOverride Function GetUpdatedFormulasByPosition(formulaCells As Dictionary(Of RelativeCellPosition, String)) As IDictionary(Of RelativeCellPosition, String)
	End Class
End Namespace
