' Base undo entry that holds a prefixed description, the workbook active at action time, a check
' list, and a stack of undo actions that subclasses push. AddToExcel registers the description
' with the Excel undo adapter. Undo activates the workbook and runs the actions.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Language

Namespace ExcelToolbox.Undo.UndoEntries
	Friend Class UndoEntry
		Public Property Undoable As Boolean = True
		Private Property Description As String
		Private ReadOnly Property Workbook As Workbook
		Public ReadOnly Property Checks As ExcelEngineCheckList
		Private ReadOnly _undoActions As New Stack(Of Action)

		Protected Sub New(description As String, activeWbAtTimeOfAction As Workbook, ByVal Optional checks As ExcelEngineCheckList = Nothing)
			Me.Description = Messages.Instance.Excel.Undo.LorvilinUndoDesciption & description
			_Workbook = activeWbAtTimeOfAction
			If checks Is Nothing Then
				' The default check list skips the protected-sheet check.
				checks = New ExcelEngineCheckList(True, False)
				checks.CheckForProtectedSheet = False
			End If
			_Checks = checks
		End Sub

		Public Sub AddToExcel()
			UndoStackEntryAdapter.AddToExcel(Description)
		End Sub

		Public Sub Undo()
			Workbook.Activate()
			' Enumerating a Stack yields the most recently added action first.
			For Each undoAction As Action In _undoActions
				undoAction.Invoke()
			Next
		End Sub

		Protected Sub AddUndoAction(action As Action)
			_undoActions.Push(action)
		End Sub
	End Class
End Namespace
