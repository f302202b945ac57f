Imports System.Linq
Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
	''' <summary>
	''' Extension of Placeholders
	''' </summary>
	Public Module PptPlacholdersExtensions
		''' <summary>
		''' Convert Placeholders to List
		''' </summary>
		''' <param name="placeholders">Placeholders</param>
		''' <returns>list of shape</returns>
		<Extension>
		Public Function ToList(placeholders As Microsoft.Office.Interop.PowerPoint.Placeholders) As List(Of Microsoft.Office.Interop.PowerPoint.Shape)
			Dim list As New List(Of Microsoft.Office.Interop.PowerPoint.Shape)
			' Each index is tried on its own. A placeholder that cannot be read is skipped, so
			' list positions may not match placeholder indexes.
			For i As Integer = 1 To placeholders.Count
				Try
					list.Add(placeholders(i))
				Catch
				End Try
			Next
			Return list
		End Function
	End Module
End Namespace
