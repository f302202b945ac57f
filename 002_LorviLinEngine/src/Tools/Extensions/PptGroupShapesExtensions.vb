' Extends PowerPoint GroupShapes with a list copy and a count that absorb errors instead of
' throwing them.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports LorviLin.Common
Imports LorviLin.Common.Logging

Namespace Tools.Extensions
	''' <summary>
	''' Extension of GroupShapes
	''' </summary>
	Public Module PptGroupShapesExtensions
		''' <summary>
		''' Convert GroupShapes to List
		''' </summary>
		''' <param name="groupShapes">GroupShapes</param>
		''' <returns>List of shapes</returns>
		<Extension>
		Public Function ToList(groupShapes As Microsoft.Office.Interop.PowerPoint.GroupShapes) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
			Dim list As New List(Of Microsoft.Office.Interop.PowerPoint.Shape)
			Try
				' A COMException during iteration ends the loop, and the shapes added so far are
				' still returned, so the list may be partial.
				For Each item As Microsoft.Office.Interop.PowerPoint.Shape In groupShapes
					list.Add(item)
				Next
			Catch ex As COMException
				Log.Error("Couldn't iterate through shape group: " & ex.Message)
			End Try
			Return list
		End Function
		
		<Extension>
		Public Function SaferCount(groupShapes As Microsoft.Office.Interop.PowerPoint.GroupShapes) As Integer
			Try
				Return groupShapes.Count
			Catch
			End Try
			' Any exception while reading Count gives 0, so an empty group and an unreadable one
			' look the same.
			Return 0
		End Function
	End Module
End Namespace
