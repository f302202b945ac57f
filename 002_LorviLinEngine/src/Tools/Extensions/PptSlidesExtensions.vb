Imports System.Linq
Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
	''' <summary>
	''' Extension module for Slides
	''' </summary>
	Public Module PptSlidesExtensions
		''' <summary>
		''' Convert Slides to List
		''' </summary>
		''' <param name="slides">Slides</param>
		''' <returns>List of slides</returns>
		<Extension>
		Public Function ToList(slides As Microsoft.Office.Interop.PowerPoint.Slides) As List(Of Microsoft.Office.Interop.PowerPoint.Slide)
			Dim list As New List(Of Microsoft.Office.Interop.PowerPoint.Slide)
			' Slides is 1-based, and the list keeps the collection's order.
			For i As Integer = 1 To slides.Count
				list.Add(slides(i))
			Next
			Return list
		End Function
		
		''' <summary>
		''' Convert slides to array of index
		''' </summary>
		''' <param name="slides">Slides</param>
		''' <returns>Array of index</returns>
		<System.Runtime.CompilerServices.Extension()>
		Public Function GetIndexes(slides As IEnumerable(Of Microsoft.Office.Interop.PowerPoint.Slide)) As Integer()
			Dim list As List(Of Microsoft.Office.Interop.PowerPoint.Slide) = slides.ToList()
			' SlideIndex is the slide's current position, so the array is a snapshot; slides at
			' positions 2 and 5 give {2, 5}. Order follows the input, not position.
			Return list.Select(Function(slide) slide.SlideIndex).ToArray()
		End Function
	End Module
End Namespace
