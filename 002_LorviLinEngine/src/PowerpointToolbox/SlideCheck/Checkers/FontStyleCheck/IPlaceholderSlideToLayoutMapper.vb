' Maps a shape on a slide to the matching shape on its layout, giving font checks a reference to
' compare against.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters

Namespace PowerpointToolbox.SlideCheck.Checkers.FontStyleCheck
Public Interface IPlaceholderSlideToLayoutMapper
    Function GetCorrespondingLayoutShape(ByVal shape As IShapeFromSlide) As IShapeAdapter
End Interface
End Namespace
