' Finds pairs of spaces, ordinary or non-breaking, that sit between two non-space characters in a
' shape's text, and reports each pair as a warning. Check takes captures from the shared compiled
' regex and wraps each one in a TextLocation and a DoubleSpaceWarning. Each warning goes into both
' the returned list and WarningList. JoinContextParts puts a visible marker in place of the
' matched text when the context is built.
Imports System.Text.RegularExpressions
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings

Namespace PowerpointToolbox.SlideCheck.Checkers

	Partial Friend Class DoubleSpaceChecker
		Inherits TextChecker
		Implements IChecker(Of IShapeLocation)

		Public ReadOnly Property Name As String = "DoubleSpaceChecker" _
			Implements IChecker(Of IShapeLocation).Name

		Private Const DoubleSpaceMarker As String = " _ _ "
		Private Const RegexOptions As RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase _
													Or Text.RegularExpressions.RegexOptions.ExplicitCapture _
													Or Text.RegularExpressions.RegexOptions.Compiled _
													Or Text.RegularExpressions.RegexOptions.Singleline

		Private Const CaptureName As String = "doubleSpace"
		''' <summary>
		''' Space and no-break space (U+00A0) count alike, so a mixed pair also matches.
		''' </summary>
		Private Shared ReadOnly _spaces As String = $"{" "c}{ChrW(&HA0)}"
		Private Shared ReadOnly _space As String = $"[{_spaces}]"
		Private Shared ReadOnly _notSpace As String = $"[^{_spaces}]"
		''' <summary>
		''' The leading non-space is consumed but kept out of the capture. The lookahead needs a
		''' non-space right after exactly two spaces, so runs of three or more spaces, and pairs at
		''' the start or end of the text, do not match. For "a  b" the match is index 0, length 3,
		''' and the capture is index 1, length 2.
		''' </summary>
		Private Shared ReadOnly DoubleSpaceRegex As Regex =
			New Regex($"{_notSpace}(?<{CaptureName}>{_space}{_space})(?={_notSpace})", RegexOptions)

		Public Function Check(shape As IShapeLocation) As IEnumerable(Of IWarning(Of ILocation)) _
			Implements IChecker(Of IShapeLocation).Check

			Dim warnings = New List(Of IWarning(Of ITextLocation))()

			Dim shapeText As String = shape.Shape.TextRange?.Text

			' Shapes without a text range give no warnings.
			If shapeText Is Nothing Then
				Return warnings
			End If

			For Each capture As Capture In GetCaptures(shapeText)
				Dim location As TextLocation = New TextLocation(shape, capture.Index, capture.Length)
				Dim warning As DoubleSpaceWarning = New DoubleSpaceWarning(location, GetContext(location, False), WarningList)
				warnings.Add(warning)
				WarningList.Add(warning)
			Next
			Return warnings
		End Function


		Private Shared Function GetCaptures(text As String) As IEnumerable(Of Capture)
			Return DoubleSpaceRegex.Matches(text).Cast(Of Match)().Select(Function(m) m.Groups(CaptureName).Captures(0))
		End Function

		''' <summary>
		''' The incoming text is ignored and the marker is passed in its place, so the context shows
		''' where the double space was.
		''' </summary>
		Protected Overrides Function JoinContextParts(text As String, contextFirstPart As String, contextSecondPart As String) As String
			Return MyBase.JoinContextParts(DoubleSpaceMarker, contextFirstPart, contextSecondPart)
		End Function
	End Class
End Namespace
