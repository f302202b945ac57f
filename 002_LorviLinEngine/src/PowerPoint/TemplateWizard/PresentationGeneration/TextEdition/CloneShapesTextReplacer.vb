' Replaces text parts in shapes and deletes every shape whose replaced text is exactly
' "CloneToDelete". Deletion waits until the base update pass has finished. A marked shape inside a
' group causes its parent group to be deleted instead. A marked table cell shape is never deleted
' and is left empty. Text with a markdown text part goes through UpdateAndFormatText. Other text
' gets plain replacement and paragraph formatting, and the missing-data message is highlighted.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Engine.PowerPoint.DynamicParts.TextParts
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TemplateWizard.PresentationGeneration.TextEdition
	Public Class CloneShapesTextReplacer : Inherits ShapesTextReplacer

		Private ReadOnly _lineBreaksAlreadyFormatted As Boolean
		''' <summary>
		''' A set, so a shape or group marked more than once is still deleted only once.
		''' </summary>
		Private ReadOnly _shapesToDelete As HashSet(Of Shape)

		Public Sub New(shapes As List(Of Shape), textPartFinder As TextPartFinder, lineBreaksAlreadyFormatted As Boolean)
			MyBase.New(shapes, textPartFinder)
			_lineBreaksAlreadyFormatted = lineBreaksAlreadyFormatted
			_shapesToDelete = New HashSet(Of Shape)
		End Sub

		Public Overrides Sub Update()
			MyBase.Update()

			For Each shape In _shapesToDelete
				shape.Delete()
			Next
		End Sub

		Protected Overrides Sub UpdateShapeFromGroup(shape As Shape, parent As Shape)
			UpdateShape(shape)
			' If the child was marked during UpdateShape, the mark moves to the parent. For
			' example, a grouped text box that resolves to "CloneToDelete" removes the whole
			' group.
			If _shapesToDelete.Contains(shape) Then
				_shapesToDelete.Remove(shape)
				_shapesToDelete.Add(parent)
			End If
		End Sub

		Protected Overrides Sub UpdateShapeFromTable(shape As Shape)
			UpdateTextInShape(shape)
			' The cell text was already cleared, so only the deletion mark is dropped.
			If _shapesToDelete.Contains(shape) Then
				_shapesToDelete.Remove(shape)
			End If
		End Sub

		Protected Overrides Sub UpdateTextInShape(shape As Shape)
			Dim text As String = shape.Text()
			' Shapes with null or empty text are skipped entirely.
			If String.IsNullOrEmpty(text) Then
				Return
			End If

			Dim isMarkdown = TextPartFinder.ContainsTextPartWithMarkdownOption(text)
			If isMarkdown Then
				UpdateAndFormatText(shape)
			Else
				' Highlighting is decided on the text after replacement and formatting, not on the
				' original text.
				Dim textToHighlight As String = ApplyOldFormatting(shape)
				If IsTextToHighlight(textToHighlight) Then
					shape.HighlightText(textToHighlight)
				End If
			End If
		End Sub

		Private Function ApplyOldFormatting(shape As Shape) As String
			Dim text As String = shape.Text()
			Dim replacedText As String = Replace(text, True)
			' Unchanged text is returned as it is, and the shape is neither reformatted nor
			' marked.
			If replacedText = text Then
				Return replacedText
			Else
				' The sentinel marks the shape and blanks its text. This matters when the shape is
				' a table cell that will not be deleted.
				If IsShapeToDelete(replacedText) Then
					_shapesToDelete.Add(shape)
					replacedText = String.Empty
				End If
				replacedText = ParagraphFormatter.SetTextAndFormatParagraphs(shape, replacedText, _lineBreaksAlreadyFormatted)
				Return replacedText
			End If
		End Function

		Private Shared Function IsShapeToDelete(text As String) As Boolean
			Return text = "CloneToDelete"
		End Function

		Private Shared Function IsTextToHighlight(text As String) As Boolean
			Return text = Messages.TemplateWizard.MissingDataInCVPartner
		End Function

	End Class
End Namespace
