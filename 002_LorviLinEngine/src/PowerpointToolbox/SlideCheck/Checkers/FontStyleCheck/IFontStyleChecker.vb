' Checks font style on shape locations. Check is redeclared to return groupable warnings rather
' than the base warning type. FontStyleRules names the two rule kinds: deviation from the layout's
' font and a non-compliant font.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.UI.ViewModel.FontStyle
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings.FontStyleWarnings

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Friend Interface IFontStyleChecker
    Inherits IChecker(Of IShapeLocation)

    Overloads Function Check(location As IShapeLocation) As IEnumerable(Of IGroupableWarning)
End Interface

Friend Enum FontStyleRules
    FontDeviationFromLayout
    NonCompliantFont
End Enum

End Namespace
