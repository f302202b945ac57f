' Builds an undo entry that saves a range through UndoRangeFacade and, when the save succeeds,
' registers a restore action; Undoable records the outcome. Before saving, it asks
' CheckNumberOfCells whether the range size is acceptable and keeps the answer. That answer is
' exposed both as a plain flag and as a nullable value that stays Nothing when no check ran.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ExcelToolbox.Undo.RangeUndo
Imports LorviLin.Engine.Tools.Extensions

Namespace ExcelToolbox.Undo.UndoEntries
	Friend Class RangeUndoEntry
		Inherits UndoEntry
		Private _userConfirmedRangeSize As Boolean?
		''' <summary>
		''' Bound to the workbook that is active when the entry is created, and Restore later looks
		''' up the saved names there.
		''' </summary>
		Private ReadOnly _undoFacade As New UndoRangeFacade(Engine.Excel.Application.ActiveWorkbook)
		Public ReadOnly Property UserConfirmedRangeSize As Boolean
			Get
				Return (If(_userConfirmedRangeSize, False))
			End Get
		End Property

		''' <summary>
		''' Nothing means the size check never ran. This happens, for example, when no range was
		''' given and several sheets were selected.
		''' </summary>
		Public ReadOnly Property UserContinueRangeSizeConfirmation As Boolean?
			Get
				Return _userConfirmedRangeSize
			End Get
		End Property

		Public Sub New(description As String, workbook As Workbook, Optional range As Range = Nothing, Optional warnUserIfSelectionTooLarge As Boolean = True, Optional entireRows As Boolean = False, Optional onlyFormat As Boolean = True)
			MyBase.New(description, workbook)

			Undoable = SaveRangeAndRegisterRestore(range, warnUserIfSelectionTooLarge, entireRows, onlyFormat)
		End Sub

		Private Function SaveRangeAndRegisterRestore(range As Range, warnUserIfSelectionTooLarge As Boolean, entireRows As Boolean, onlyFormat As Boolean) As Boolean
			Try
				If Save(range, warnUserIfSelectionTooLarge, entireRows, onlyFormat) Then
					AddUndoAction(AddressOf Restore)
					Return True
				End If
			Catch ex As Exception
				Log.[Error]("undo : couldn't save range", ex)
				Return False
			End Try
			Return False
		End Function

		Private Function Save(range As Range, warnUserIfSelectionTooLarge As Boolean, entireRows As Boolean, onlyFormat As Boolean) As Boolean
			If range Is Nothing Then
				Dim window As Window = Engine.Excel.Application.ActiveWindow
				If window.GetSelectedSheetsCount > 1 Then
					' Range allowed only in one sheet
					Return False
				End If
				range = Engine.Excel.Application.Selection
			End If
			_userConfirmedRangeSize = UndoRangeFacade.CheckNumberOfCells(range, warnUserIfSelectionTooLarge)
			' A refused size check ends the save here, so no restore action gets registered.
			If Not _userConfirmedRangeSize.Value Then
				Return False
			End If
			Return _undoFacade.Save(range, entireRows, onlyFormat)
		End Function

		Private Sub Restore()
			_undoFacade.Restore()
		End Sub
	End Class
End Namespace
