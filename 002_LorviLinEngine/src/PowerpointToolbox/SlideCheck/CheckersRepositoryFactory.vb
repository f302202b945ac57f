' Builds a checker for each rule and sorts them into presentation, slide and shape lists, each
' wrapped so that checker exceptions are caught. The library-slide outdated checker is also kept,
' unwrapped, on its own property. Any built checker that fits none of the three location types
' makes initialization throw.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck
Friend Class CheckersRepositoryFactory
    Public Property PresentationCheckers As List(Of IChecker(Of PresentationLocation))
    Public Property SlideCheckers As List(Of IChecker(Of SlideLocation))
    Public Property ShapeCheckers As List(Of IChecker(Of IShapeLocation))
    Public Property LibrarySlideV2OutdatedChecker As LibrarySlideV2OutdatedChecker

    Public Sub InitializeCheckers(rules As IEnumerable(Of Rule))
        Dim allCheckers = rules.Select(Function(rule) CheckerFactory.Build(rule)).ToList()

        Dim allPresentationCheckers = allCheckers.OfType(Of IChecker(Of PresentationLocation))().ToList()
        Dim allSlideCheckers = allCheckers.OfType(Of IChecker(Of SlideLocation))().ToList()
        Dim allShapeCheckers = allCheckers.OfType(Of IChecker(Of IShapeLocation))().ToList()

        PresentationCheckers = CheckerFactory.WithExceptionsCatching(allPresentationCheckers)
        SlideCheckers = CheckerFactory.WithExceptionsCatching(allSlideCheckers)
        ShapeCheckers = CheckerFactory.WithExceptionsCatching(allShapeCheckers)
        ' SingleOrDefault gives Nothing when no rule produced this checker and throws if more than
        ' one did.
        LibrarySlideV2OutdatedChecker = allCheckers.OfType(Of LibrarySlideV2OutdatedChecker)().SingleOrDefault()

        ' A checker that implements none of the three interfaces survives all three Except calls.
        ' Except also drops duplicates, which does not affect this emptiness test.
        Dim weHandledAllCheckerTypes = Not allCheckers.Except(allPresentationCheckers).Except(allSlideCheckers).Except(allShapeCheckers).Any()

        If Not weHandledAllCheckerTypes Then
            Throw New NotSupportedException()
        End If
    End Sub
End Class
End Namespace
