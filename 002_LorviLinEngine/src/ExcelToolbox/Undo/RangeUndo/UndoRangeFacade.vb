' Wraps an UndoRange for one workbook. Save stores a range through UndoRange and records that
' range under a second workbook name. Restore later reads both named references back and passes
' them to UndoRange.Restore, so a successful Save must come first. A shared last-confirmed range
' lets repeated size checks on the same address skip the prompt.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Engine.ExcelToolbox.Undo.RangeUndo
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions.ExcelRangeExtensions

Namespace ExcelToolbox.Undo.RangeUndo
	Friend Class UndoRangeFacade
		Private Const SheetName As String = "LORVILIN_Undo"
		Private Const OldSheetName As String = "upsundo"
		Private Const RangeName As String = "_UNDO_UPS_"
		Private Const SelectedRangeName As String = "_UNDO_UPS_SEL_"
		Private ReadOnly _undoRange As New UndoRange(SheetName, OldSheetName, RangeName)
		Private ReadOnly _workbook As Workbook
		''' <summary>
		''' Shared by all instances, so one confirmation covers every facade until another range is
		''' confirmed.
		''' </summary>
		Private Shared Property LastConfirmedRange As Range

		Public Sub New(workbook As Workbook)
			Me._workbook = workbook
		End Sub

		Public Function Save(range As Range, entireRows As Boolean, onlyFormat As Boolean) As Boolean
			Dim result As Boolean = _undoRange.Save(range, False, entireRows, onlyFormat)
			If result Then
				Dim wbParent As Workbook = range.ParentWorkbook
				' The name goes into the range's own workbook, but Restore reads names from the
				' constructor's workbook, so the two must be the same.
				UndoRange.AddName(wbParent, SelectedRangeName, range)
			End If
			Return result
		End Function

		Public Shared Function CheckNumberOfCells(range As Range, warnUserIfSelectionTooLarge As Boolean) As Boolean
			If IsAlreadyConfirmed(range) Then
				Return True
			End If
			Dim canBeSaved = UndoRange.CanBeSaved(range, CType(If(warnUserIfSelectionTooLarge, UserRangeConfirmation.YesNoCheck, UserRangeConfirmation.YesNo), UserRangeConfirmation))
			If canBeSaved Then
				LastConfirmedRange = range
			End If
			Return canBeSaved
		End Function

		Private Shared Function IsAlreadyConfirmed(range As Range) As Boolean
			Try
				' External addresses include workbook and sheet, so the same cells on another
				' sheet are not treated as confirmed. Any error while reading an address also
				' counts as not confirmed.
				If LastConfirmedRange IsNot Nothing AndAlso range.Address(External:=True) = LastConfirmedRange.Address(External:=True) Then
					Return True
				End If
			Catch
			End Try
			Return False
		End Function

		Public Sub Restore()
			Dim names = _workbook.Names
			Dim nameRefRange = names.Item(RangeName)
			Dim nameRefSelectedRange = names.Item(SelectedRangeName)
			Dim rangeToSave = Engine.Excel.Application.Range(nameRefRange.RefersTo)
			Dim selectedRangeToSave = Engine.Excel.Application.Range(nameRefSelectedRange.RefersTo)
			_undoRange.Restore(rangeToSave, selectedRangeToSave)
		End Sub
	End Class
End Namespace
