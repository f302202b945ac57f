' Recognises a slide whose notes carry a marker for one slide part type, and pairs that slide with
' the key written in the marker.
Imports System.Text.RegularExpressions
Imports LorviLin.Engine.Tools.Extensions

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
	Public Class SlidePartFinder

		Private Const FieldKeyGroup = "FieldKey"
		Private Const RegexOptions = System.Text.RegularExpressions.RegexOptions.IgnoreCase

		Friend ReadOnly Property SlidePartRegex As Regex

		Public Sub New(slidePartType As SlidePartType)
			' The match ignores case, and the greedy group runs to the last "#>" on the line. For
			' a type T, the notes "<#T=skills#>" give the key "skills".
			_SlidePartRegex = New Regex($"<#{slidePartType}=(?<{FieldKeyGroup}>.*)#>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
		End Sub

		Public Function GetSlidePartIfMatch(slide As Microsoft.Office.Interop.PowerPoint.Slide) As SlidePart
			Dim match As Match = SlidePartRegex.Match(slide.NoteText())
			If match.Success Then
				Dim fieldKey = match.Groups(FieldKeyGroup).Value
				Return New SlidePart(fieldKey, slide)
			Else
				' Slides without a marker give Nothing, so callers must check for it.
				Return Nothing
			End If
		End Function

	End Class
End Namespace
