' Shrinks a shape pasted into Word when it is wider than the space available at the selection.
' PasteAndTryResize records the document's shape IDs, runs the paste and measures the available
' space. It then finds the pasted shape as the one ID missing from that record. Every step after
' the paste is best effort: failures are logged and the paste itself is kept.
Imports LorviLin.Common
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.ImportExcel.OfficeObjectsWrappers
Imports LorviLin.Engine.Tools.Extensions

Namespace LibraryV2.Insert
Friend Class WordShapeResizer
	Public Shared Sub PasteAndTryResize(activeWindow As Microsoft.Office.Interop.Word.Window, pasteAction As Action)
		Dim allShapesIds = TryGetAllShapes(activeWindow)

		pasteAction.Invoke()

		Dim availableWidth = TryGetavailableSizeInWord(activeWindow)
		' Resizing is skipped when the record is Nothing (more than 100 shapes, or an error while
		' listing them) or when no space could be measured.
		If availableWidth.HasValue AndAlso allShapesIds IsNot Nothing Then
			TryResizeShapeInWord(activeWindow, availableWidth.Value, allShapesIds.Keys)
		End If
	End Sub
	Private Shared Function TryGetAllShapes(activeWindow As Microsoft.Office.Interop.Word.Window) _
		As Dictionary(Of Integer, Microsoft.Office.Interop.Word.Shape)

		Try
			Dim shapesIds = New Dictionary(Of Integer, Microsoft.Office.Interop.Word.Shape)
			Dim shapes As Microsoft.Office.Interop.Word.Shapes = activeWindow.Document.Shapes
			If shapes.Count > 100 Then
				Return Nothing
			End If
			For Each shape As Microsoft.Office.Interop.Word.Shape In shapes
				' A repeated ID makes Add throw, which is caught and turns the record into
				' Nothing.
				shapesIds.Add(shape.ID, shape)
			Next
			Return shapesIds
		Catch ex As Exception
			Log.[Error]($"TryGetAllShapes failed", ex)
			Return Nothing
		End Try
	End Function

	Private Shared Function GetPastedShape(activeWindow As Microsoft.Office.Interop.Word.Window,
	                                       originalShapeIds As ICollection(Of Integer)) As Microsoft.Office.Interop.Word.Shape
		Dim allShapesIds = TryGetAllShapes(activeWindow)
		' Single needs exactly one new ID. Zero or several new shapes throw, and the caller logs
		' the error.
		Dim pastedId = allShapesIds.Keys.Single(Function(id) Not originalShapeIds.Contains(id))
		Return allShapesIds(pastedId)
	End Function

	Private Shared Function TryGetavailableSizeInWord(activeWindow As Microsoft.Office.Interop.Word.Window) _
		As (Width As Single, Height As Single)?
		Try
			Dim wordSelectionWrapper =
					New WordSelectionWrapper(activeWindow.Selection)
			Return wordSelectionWrapper.GetAvailableSpaceInContainingRange()
		Catch ex As Exception
			Log.[Error]("Cannot find page size", ex)
			Return Nothing
		End Try
	End Function

	Private Shared Sub TryResizeShapeInWord(activeWindow As Microsoft.Office.Interop.Word.Window,
	                                        availableSize As (Width As Single, Height As Single),
	                                        originalShapeIds As ICollection(Of Integer))

		Try
			Dim shape As Microsoft.Office.Interop.Word.Shape = GetPastedShape(activeWindow, originalShapeIds)
			' Only the width is compared; the measured height is not used.
			If shape.Width > availableSize.Width Then
				Resize(shape, availableSize.Width)
			End If
		Catch ex As Exception
			Log.[Error]("Cannot resize element", ex)
		End Try
	End Sub
	Private Shared Sub Resize(shape As Microsoft.Office.Interop.Word.Shape, availableWidth As Single)
		Dim lockAspectRatio As Microsoft.Office.Core.MsoTriState = shape.LockAspectRatio
		Try
			' Locking the aspect ratio makes the height scale with the width, so a 600x300 shape
			' set to width 450 becomes 450x225. The original lock state is restored in Finally.
			shape.LockAspectRatio = True.ToMsoTriState
			shape.Width = availableWidth
		Finally
			shape.LockAspectRatio = lockAspectRatio
		End Try
	End Sub
End Class
End Namespace
