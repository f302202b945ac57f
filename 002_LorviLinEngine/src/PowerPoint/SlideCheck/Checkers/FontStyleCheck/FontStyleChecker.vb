' Runs one checker per FontStyleRules value over every shape and sub-shape of a slide. The
' resulting warnings are grouped by rule, then by each warning's NameForGrouping, and each group
' becomes one warning through GroupedWarningFactory. Checkers that are TextCheckers also receive
' the shape's list from WarningsByShapeID, so that map must be set before Check whenever such a
' checker exists.
Imports System.Collections.Generic
Imports System.Linq
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerPoint.SlideCheck.Checkers.FontStyleCheck
	Friend Class FontStyleChecker
		Implements IChecker(Of SlideLocation)
		''' <summary>
		''' Built once per type, and its enumeration order fixes the order in which rules run on
		''' each shape.
		''' </summary>
		Private Shared ReadOnly AllRules As IEnumerable(Of FontStyleRules) = System.Enum.GetValues(GetType(FontStyleRules)).Cast(Of FontStyleRules)()
		Private ReadOnly Property FontChecks As Dictionary(Of FontStyleRules, IFontStyleChecker)
		Public Property WarningsByShapeID As WarningsByShapeIdMap

		Public Sub New()
			' One checker per rule is built here and reused for every shape this instance checks.
			FontChecks = AllRules.ToDictionary(Of FontStyleRules, IFontStyleChecker)(Function(rule) rule, Function(rule) CheckerFactory.Build(rule))
		End Sub

		Public Function Check(location As SlideLocation) As IEnumerable(Of IWarning(Of ILocation)) Implements IChecker(Of SlideLocation).Check
			Dim warningsByCategoryAndByName As IEnumerable(Of Dictionary(Of String, List(Of IGroupableWarning))) = GetWarningsByCategoryAndByName(location)
			Return warningsByCategoryAndByName.SelectMany(Of IWarning(Of ILocation))(AddressOf BuildFontWarning)
		End Function

		''' <summary>
		''' The rule dictionaries are filled in place while shapes are visited. Only their Values
		''' are returned, so the rule level is dropped and only the name groups remain.
		''' </summary>
		Private Function GetWarningsByCategoryAndByName(location As SlideLocation) As IEnumerable(Of Dictionary(Of String, List(Of IGroupableWarning)))
			Dim warningsByCategoryAndByName As New Dictionary(Of FontStyleRules, Dictionary(Of String, List(Of IGroupableWarning)))()
			location.Slide.ApplyOnShapesAndSubShapes(
				Sub(shape, parent)
					Dim shapeLocation As New ShapeLocation(shape, location, parent)
					AddWarningsForOneShape(warningsByCategoryAndByName, shapeLocation)
				End Sub)
			Return warningsByCategoryAndByName.Values
		End Function

		Private Sub AddWarningsForOneShape(warningsByCategoryAndByName As Dictionary(Of FontStyleRules, Dictionary(Of String, List(Of IGroupableWarning))), shapeLocation As ShapeLocation)
			For Each rule As FontStyleRules In AllRules
				Dim checker = TryCast(FontChecks(rule), TextChecker)
				Dim isTextChecker As Boolean = checker IsNot Nothing
				' A TextChecker gets the list for this shape ID, and shapes sharing an ID share
				' one list.
				If isTextChecker Then checker.WarningList = WarningsByShapeID.GetOrCreate(shapeLocation.ShapeID)
				' A missing rule entry gets a new dictionary, which is stored back after the loop,
				' so every rule ends up with an entry even when it finds nothing.
				Dim warningsGroupByName As Dictionary(Of String, List(Of IGroupableWarning)) = If(warningsByCategoryAndByName.ContainsKey(rule), warningsByCategoryAndByName(rule), New Dictionary(Of String, List(Of IGroupableWarning))())
				Dim newWarnings As IEnumerable(Of IGroupableWarning) = FontChecks(rule).Check(shapeLocation)
				For Each newWarning As IGroupableWarning In newWarnings
					' Example: warnings named A, A, B give group A with two warnings and group B
					' with one.
					If Not warningsGroupByName.ContainsKey(newWarning.NameForGrouping) Then warningsGroupByName(newWarning.NameForGrouping) = New List(Of IGroupableWarning)()
					warningsGroupByName(newWarning.NameForGrouping).Add(newWarning)
				Next
				warningsByCategoryAndByName(rule) = warningsGroupByName
			Next
		End Sub

		''' <summary>
		''' Each name group becomes one warning, so groups A and B yield two warnings, while an
		''' empty rule dictionary yields none.
		''' </summary>
		Private Shared Function BuildFontWarning(warningsByName As Dictionary(Of String, List(Of IGroupableWarning))) As IEnumerable(Of IWarning(Of ILocation))
			Return warningsByName.Select(Function(kvp)
											Dim groupableWarnings As List(Of IGroupableWarning) = kvp.Value
											Dim warning As IWarning(Of ILocation) = GroupedWarningFactory.Build(groupableWarnings)
											Return warning
										End Function)
		End Function

		Public ReadOnly Property Name As String = "FontStyleChecker" Implements IChecker.Name
	End Class
End Namespace
