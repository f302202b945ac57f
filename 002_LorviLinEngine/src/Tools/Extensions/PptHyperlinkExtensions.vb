Imports System.Runtime.CompilerServices

Namespace Tools.Extensions
	''' <summary>
	''' Extension module for Hyperlink
	''' </summary>
	Public Module PptHyperlinkExtensions
		
		<Extension>
		Public Function TryGetParentTextRange(hyperlink As Microsoft.Office.Interop.PowerPoint.Hyperlink) As Microsoft.Office.Interop.PowerPoint.TextRange
			' Goes from the link to its ActionSetting, then to that setting's TextRange. It
			' returns Nothing when either parent is of another type.
			Return TryCast(TryCast(hyperlink.Parent, Microsoft.Office.Interop.PowerPoint.ActionSetting)?.Parent, Microsoft.Office.Interop.PowerPoint.TextRange)
		End Function
		
		''' <summary>
		''' Try the get parent shape of the [Hyperlink]
		''' </summary>
		''' <param name="hyperlink">Hyperlink</param>
		''' <returns>Parent shape of the [Hyperlink], nothing if error with [Hyperlink]</returns>
		<Extension>
		Public Function TryGetParentShape(hyperlink As Microsoft.Office.Interop.PowerPoint.Hyperlink) As Microsoft.Office.Interop.PowerPoint.Shape
			Dim range As Microsoft.Office.Interop.PowerPoint.TextRange = TryGetParentTextRange(hyperlink)
			' The range is Nothing when the link does not sit on text.
			Return range.TryGetParentShape()
		End Function
		
		<Extension>
		Public Function IsLorviLinLink(hyperLink As Microsoft.Office.Interop.PowerPoint.Hyperlink) As Boolean
			' A case-sensitive prefix test, so a tip starting with "lorvilin#" is not recognised.
			Return hyperLink.ScreenTip.StartsWith("LORVILIN#")
		End Function
	End Module
End Namespace
