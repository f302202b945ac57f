' A special paste that writes back the source formulas exactly as they were captured. Excel's
' relative reference adjustment is undone for every formula cell.
Namespace ExcelToolbox.CopyPaste.Formulas
	Public Class ExactCopyPaste
		Inherits SpecialCopyPasteBase

		Public Sub New(source As Microsoft.Office.Interop.Excel.Range, destination As Microsoft.Office.Interop.Excel.Range)
			MyBase.New(source, destination)
		End Sub

		''' <summary>
		''' Returning the captured map unchanged makes the base class rewrite each pasted cell with
		''' its original formula text.
		''' </summary>
		Protected Overrides Function GetUpdatedFormulasByPosition(formulaCells As Dictionary(Of RelativeCellPosition, String)) As IDictionary(Of RelativeCellPosition, String)
			Return formulaCells
		End Function
	End Class
End Namespace
