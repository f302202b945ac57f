Imports System.Collections.Generic
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerPoint.SlideCheck.Checkers.FontStyleCheck
	''' <summary>
	''' Builds the one warning that stands for all the font warnings of a rule and name on a slide.
	''' </summary>
	Friend Class GroupedWarningFactory
		''' <summary>
		''' The list must not be empty: the grouped warning reads its first element.
		''' </summary>
		Public Shared Function Build(groupableWarnings As List(Of IGroupableWarning)) As IWarning(Of ILocation)
			Return New GroupedWarning(groupableWarnings)
		End Function
	End Class
End Namespace
