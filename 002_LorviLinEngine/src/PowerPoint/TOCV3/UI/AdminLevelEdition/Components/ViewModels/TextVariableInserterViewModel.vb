Imports System.Runtime.InteropServices
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.PowerpointToolbox.TOCV3
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.Information
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Engine.Tools.LorviLinTheme.Commands

Namespace PowerPoint.TOCV3.UI.AdminLevelEdition.Components.ViewModels
	''' <summary>
	''' Puts the selected text variable into the single selected shape, either at the caret or
	''' selection, or at the end of its text.
	''' </summary>
	Public Class TextVariableInserterViewModel

		''' <summary>
		''' The shared list is initialised before any instance. First throws if the list is empty.
		''' </summary>
		Public Property SelectedTextVariable As String = TextVariables.First
		Public Shared ReadOnly Property TextVariables As List(Of String) = ReminderShape.GetAllTextVariables
		Private ReadOnly _application As Microsoft.Office.Interop.PowerPoint.Application

		''' <summary>
		''' Variables are always inserted in upper case, whatever their casing in the list.
		''' </summary>
		Private ReadOnly Property UpperCaseSelectedTextVariable As String
			Get
				Return Me.SelectedTextVariable.ToUpper
			End Get
		End Property

		''' <summary>
		''' Command to insert the selected text variable into the shape
		''' </summary>
		Public ReadOnly Property InsertTextVariableCommand As System.Windows.Input.ICommand = New EngineActionCommand(Sub()
																															   Me.InsertTextVariable()
																														   End Sub, Messages.PowerPoint.Toc.EditAgenda.InsertTextVariable, Nothing, False)

		Public Sub New(application As Microsoft.Office.Interop.PowerPoint.Application)
			Me._application = application
		End Sub

		Private Sub InsertTextVariable()
			Dim selection = Me._application.ActiveWindow.Selection

			'Check if the user has selected one shape and a text
			Dim selectedTextRange = TryGetSelectedTextRange(selection)
			If selectedTextRange Is Nothing Then
				Return
			End If

			' Fetched before branching. Only the text-selection branch stops when it is Nothing.
			Dim fullTextRange = TryGetFullTextRange(selection)
			'PowerPnt == Ppselectiontype.ppSelectionText if the cursor is moved inside the shape in a textbox
			If selection.Type = PpSelectionType.ppSelectionText Then
				If fullTextRange Is Nothing Then
					Return
				End If
				InsertTextVariableWhenCursorIsInsideTheShape(selectedTextRange, fullTextRange)

			ElseIf selection.Type = PpSelectionType.ppSelectionShapes Then
				'PowerPnt == Ppselectiontype.ppSelectionShapes if the cursor is selecting the object and not moved inside the textbox
				'insert the text at the end and position the cursor to the end of the text.
				InsertTextVariableWhenCursorIsOnTheShape(fullTextRange)
			End If
		End Sub

		Private Sub InsertTextVariableWhenCursorIsInsideTheShape(selectedTextRange As TextRange, fullTextRange As TextRange)
			Dim currentStartPosition As Int32 = selectedTextRange.Start
			' TextRange.Start is 1-based and String.Remove is 0-based. With Start 3, the edit
			' begins at string index 2.
			Dim startPosition As Int32 = currentStartPosition - 1
			' The whole frame text is rewritten, and the selected characters are replaced. A bare
			' caret has Length 0, so the variable is simply inserted.
			fullTextRange.Text = fullTextRange.Text.Remove(startPosition, selectedTextRange.Length).Insert(startPosition, UpperCaseSelectedTextVariable)
			' This is the 1-based position just after the inserted text. Inserting 4 characters at
			' Start 3 gives 7.
			Dim endStartPosition = currentStartPosition + Me.UpperCaseSelectedTextVariable.Length
			fullTextRange.PositionCursor(endStartPosition)
		End Sub

		''' <summary>
		''' The shape itself is selected, not its text, so the variable is appended at the end.
		''' </summary>
		Private Sub InsertTextVariableWhenCursorIsOnTheShape(fullTextRange As TextRange)
			fullTextRange.Select()
			fullTextRange.InsertAfter(UpperCaseSelectedTextVariable)
			Dim insertionLength = fullTextRange.Length + 1
			fullTextRange.PositionCursor(insertionLength)
		End Sub

		Private Shared Function TryGetSelectedTextRange(selection As Selection) As TextRange
			Try
				If selection.ShapeRange.Count > 1 Then
					' In this case the localisation of where to insert the textVariable is ambiguous
					InformationWindow.DisplayWarningWindow(Messages.PowerPoint.Toc.EditAgenda.SelectOnlyOneShape, Nothing)
					Return Nothing
				End If

				Return selection.TextRange
			Catch comException As COMException
				InformationWindow.DisplayWarningWindow(Messages.PowerPoint.Toc.EditAgenda.SelectAShape, Nothing)
			Catch exception As Exception
				LogError("An exception was thrown", exception)
			End Try

			Return Nothing
		End Function

		Private Shared Function TryGetFullTextRange(selection As Selection) As TextRange
			Try
				Dim fullTextRange = selection.ShapeRange.TextFrame.TextRange
				Return fullTextRange
			Catch exception As Exception
				LogError("An exception was thrown", exception)
			End Try

			Return Nothing
		End Function

		Private Shared Sub LogError(message As String, exception As Exception)
			' The prefix groups all entries from this inserter in the log.
			Log.Error($"[Insert text variable] {message}", exception)
		End Sub
	End Class
End Namespace
