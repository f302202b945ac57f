' Maps shape IDs to lists of text warnings and creates an empty list the first time an ID is
' requested, so callers can append to it.
Namespace PowerPoint.SlideCheck.Checkers.FontStyleCheck
	Friend Class WarningsByShapeIdMap
		Inherits Dictionary(Of String, List(Of LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.IWarning(Of LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations.ITextLocation)))

		Public Function GetOrCreate(shapeID As String) As List(Of LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.IWarning(Of LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations.ITextLocation))
			' Later calls with the same ID return that same list instance.
			If Not ContainsKey(shapeID) Then Add(shapeID, New List(Of LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.IWarning(Of LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations.ITextLocation))())
			Return Me(shapeID)
		End Function
	End Class
End Namespace
