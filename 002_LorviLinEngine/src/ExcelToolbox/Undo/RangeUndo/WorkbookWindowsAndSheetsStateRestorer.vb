' Captures which sheets each window of a workbook has selected, keyed by window caption, and
' reselects them later. Construct it before an action that may change sheet selection, then call
' Restore afterwards. The constructor also remembers the application's active window, and Restore
' reactivates that window even if reselecting fails. If capturing throws, Restore does nothing.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging

Namespace ExcelToolbox.Undo.RangeUndo
	Friend Class WorkbookWindowsAndSheetsStateRestorer
		Private ReadOnly _wb As Workbook
		Private ReadOnly _initialActiveWindow As Window
		Private ReadOnly _windows As Windows
		''' <summary>
		''' Keyed by caption, so windows that share a caption merge their sheet names into one list.
		''' </summary>
		Private ReadOnly _selectedSheetsNamesPerWindow As New Dictionary(Of String, List(Of String))()
		Private ReadOnly _saveFailed As Boolean = False

		Friend Sub New(wb As Workbook)
			Me._wb = wb
			Me._windows = wb.Windows
			Dim app As Microsoft.Office.Interop.Excel.Application = wb.Application
			_initialActiveWindow = app.ActiveWindow
			Try
				For Each window As Window In _windows
					Dim caption As String = window.Caption
					If Not _selectedSheetsNamesPerWindow.ContainsKey(caption) Then
						_selectedSheetsNamesPerWindow.Add(caption, New List(Of String)())
					End If
					Dim activeSheet = window.ActiveSheet
					Dim selectedSheets = window.SelectedSheets
					For Each sh As Object In selectedSheets
						Dim sheetName As String = sh.Name
						If sheetName = activeSheet.Name Then
							' The active sheet is inserted at index 0 so that it leads the array
							' passed to Sheets in Restore.
							_selectedSheetsNamesPerWindow(caption).Insert(0, sheetName)
						Else
							_selectedSheetsNamesPerWindow(caption).Add(sheetName)
						End If
					Next
				Next
			Catch ex As Exception
				_saveFailed = True
				Log.[Error]("Couldn't save workbook's windows and sheets states", ex)
			End Try
		End Sub

		Friend Sub Restore()
			If _saveFailed Then
				Return
			End If
			Try
				For Each window As Window In _windows
					Dim caption As String = window.Caption
					' A window is skipped if its caption was not captured, if it had no saved
					' sheets, or if its selection is unchanged, so it is not activated without
					' need.
					If _selectedSheetsNamesPerWindow.ContainsKey(caption) AndAlso _selectedSheetsNamesPerWindow?(caption).Any() AndAlso Not PreviouslyAndCurrentlySelectedSheetsAreExactlyTheSame(window) Then
						window.Activate()
						Dim sheets = _wb.Sheets
						' Indexing Sheets with a string array returns a multi-sheet collection,
						' and selecting it selects all of the saved sheets together.
						Dim sheetsCol As Object = sheets(_selectedSheetsNamesPerWindow(caption).ToArray())
						sheetsCol.Select()
					End If
				Next
			Catch ex As Exception
				Log.[Error]("Couldn't restore workbook's windows and sheets states", ex)
			Finally
				_initialActiveWindow.Activate()
			End Try
		End Sub

		Private Function PreviouslyAndCurrentlySelectedSheetsAreExactlyTheSame(window As Window) As Boolean
			Dim previouslySelectedSheets As List(Of String) = _selectedSheetsNamesPerWindow(CStr(window.Caption))
			' Both lists are sorted, so only the set of sheet names counts. For example, {B, A}
			' saved and {A, B} current match.
			Dim orderedPreviouslySelectedSheets = previouslySelectedSheets.OrderBy(Function(names) names)
			Dim currentlySelectedSheetsNames = window.SelectedSheets.Cast(Of Object)().[Select](Function(sh) CStr(sh.Name))
			Dim currentlySelectedSheets As List(Of String) = currentlySelectedSheetsNames.OrderBy(Function(names) names).ToList()
			Return currentlySelectedSheets.SequenceEqual(orderedPreviouslySelectedSheets)
		End Function
	End Class
End Namespace
