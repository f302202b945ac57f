' Builds an undo entry that snapshots every cell of a range: its formula if it has one, otherwise
' its raw Value2, plus its font. It registers Restore as the undo action. Restore looks the range
' up again by sheet and address and walks its cells in the same order, writing content and font
' back by position. A cell whose content cannot be written is cleared and logged, so one bad cell
' does not stop the rest.
Imports Microsoft.Office.Interop.Excel
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Excel

Namespace ExcelToolbox.Undo.UndoEntries
	Friend Class RangeContentUndoEntry
		Inherits UndoEntry
		Private Class CellContentAndFont
			Public Property Content As Object
			Public Property IsFormula As Boolean
			Public Property Font As CellFont
		End Class

		''' <summary>
		''' Holds one item per cell, in the order cells.ToList yields them. Restore depends on that
		''' same order to pair each item with its cell.
		''' </summary>
		Private ReadOnly _cellsContentAndFont As List(Of CellContentAndFont)
		Private ReadOnly _worksheet As Worksheet
		Private ReadOnly _address As String

		Public Sub New(description As String, cells As Range)
			MyBase.New(description, cells.ParentWorkbook)
			_cellsContentAndFont = New List(Of CellContentAndFont)()
			_worksheet = cells.Worksheet
			_address = cells.AddressLocal
			For Each cell In cells.ToList
				_cellsContentAndFont.Add(StoreCellContentAndFont(cell))
			Next
			AddUndoAction(AddressOf Restore)
		End Sub

		Private Shared Function StoreCellContentAndFont(cell As Range) As CellContentAndFont
			Dim hasFormula As Boolean = cell.HasFormula
			' IIf evaluates both arguments, so Formula and Value2 are both read for every cell.
			Dim content As Object = IIf(hasFormula, cell.Formula, cell.Value2)
			Return New CellContentAndFont() With {
				.Content = content,
				.IsFormula = hasFormula,
				.Font = New CellFont(cell)
			}
		End Function

		Public Sub Restore()
			Try
				Log.[Error]($"{NameOf(RangeContentUndoEntry)} {NameOf(Restore)}:Starting restore")
				Dim index As Integer = 0
				' The range is resolved again from the stored address, and index walks in step
				' with the snapshot list.
				For Each cell As Range In _worksheet(_address).ToList
					TryRestoreCellContent(cell, _cellsContentAndFont(index))
					_cellsContentAndFont(index).Font.Apply(cell)
					index += 1
				Next
			Catch ex As Exception
				Log.[Error]($"{NameOf(RangeContentUndoEntry)} {NameOf(Restore)}: Could not restore", ex)
			End Try
		End Sub

		Private Sub TryRestoreCellContent(cell As Range, cellContentAndFont As CellContentAndFont)
			Try
				RestoreCellContent(cell, cellContentAndFont)
			Catch ex As Exception
				InsertEmptyCellWithLogWarning(cell, ex)
			End Try
		End Sub

		Private Shared Sub RestoreCellContent(cell As Range, cellContentAndFont As CellContentAndFont)
			If cellContentAndFont.IsFormula Then
				cell.Formula = cellContentAndFont.Content
			Else
				cell.Value2 = cellContentAndFont.Content
			End If
		End Sub

		Private Sub InsertEmptyCellWithLogWarning(cell As Range, ex As Exception)
			' Writing an empty formula leaves the cell blank rather than keeping the value it had
			' before the undo.
			cell.Formula = String.Empty
			Dim address As String = cell.AddressLocal
			Log.[Error]($"{NameOf(RangeContentUndoEntry)} {NameOf(TryRestoreCellContent)}: Invalid content, could not restore at cell {address}", ex)
		End Sub
	End Class
End Namespace
