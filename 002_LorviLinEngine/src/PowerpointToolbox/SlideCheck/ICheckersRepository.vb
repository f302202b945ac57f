' Holds checker lists for presentation, shape and slide locations, and can inform the checkers
' that the library cache is outdated.
Namespace PowerpointToolbox.SlideCheck
    Public Interface ICheckersRepository
        ReadOnly Property PresentationCheckers() As List(Of Checkers.IChecker(Of Locations.PresentationLocation))
        ReadOnly Property ShapeCheckers() As List(Of Checkers.IChecker(Of Locations.IShapeLocation))
        ReadOnly Property SlideCheckers() As List(Of Checkers.IChecker(Of Locations.SlideLocation))

        Sub InformCheckersAboutOutdatedLibraryCache()
    End Interface
End Namespace
