Namespace Tools.Excel.FormulaAnalysis
	Public Class Block
		Inherits FormulaPart
		''' <summary>
		''' the block string as it is written in the formula 
		''' Warning : if called from Analysis, this is the translation of TextInFormula in US, without $ sign, and in A1 format
		''' </summary>
		Public ReadOnly Property TextInNotLocalizedFormula As String
		''' <summary>
		''' Parent worksheet of the formula
		''' </summary>
		Public ReadOnly Property ParentWorksheet As Microsoft.Office.Interop.Excel.Worksheet
		''' <summary>
		''' True if in external worbook
		''' </summary>
		Public Property IsInClosedWorkBook As Boolean

		''' <summary>
		''' IsInClosedWorkBook is not set here, so it stays False until the caller sets it after
		''' construction.
		''' </summary>
		Public Sub New(parentWorksheet As Microsoft.Office.Interop.Excel.Worksheet, positionInFormula As Integer, addressInFormula As String, textInNotLocalizedFormula As String)
			MyBase.New(positionInFormula, addressInFormula)
			' These read-only properties can only be assigned here, so they are fixed for the
			' block's lifetime.
			Me._TextInNotLocalizedFormula = textInNotLocalizedFormula
			Me._ParentWorksheet = parentWorksheet
		End Sub

	End Class
End Namespace
