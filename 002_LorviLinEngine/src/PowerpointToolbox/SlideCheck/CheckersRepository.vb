' Holds the checkers to run, grouped by the location they inspect: presentation, slide or shape.
' All of them are built once in the constructor by CheckersRepositoryFactory. The library slide
' checker is also kept apart so that a cache refresh can reach it.
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations

Namespace PowerpointToolbox.SlideCheck
Friend Class CheckersRepository
    Implements ICheckersRepository

    ''' <summary>
    ''' Cast is lazy, so each enumeration reads the Rule values again.
    ''' </summary>
    Private Shared ReadOnly AllRules As IEnumerable(Of Rule) = [Enum].GetValues(GetType(Rule)).Cast(Of Rule)

    Public ReadOnly Property PresentationCheckers As List(Of IChecker(Of PresentationLocation)) _
        Implements ICheckersRepository.PresentationCheckers

    Public ReadOnly Property SlideCheckers As List(Of IChecker(Of SlideLocation)) Implements ICheckersRepository.SlideCheckers
    Public ReadOnly Property ShapeCheckers As List(Of IChecker(Of IShapeLocation)) Implements ICheckersRepository.ShapeCheckers

    Private ReadOnly _librarySlideV2OutdatedChecker As LibrarySlideV2OutdatedChecker

    ''' <summary>
    ''' An empty rule sequence means every Rule value is applied.
    ''' </summary>
    Public Sub New(rulesToApply As IEnumerable(Of Rule))
        ' Checkers are only initialized if demanded
        If Not rulesToApply?.Any() Then rulesToApply = AllRules

        Dim builder = New CheckersRepositoryFactory()
        builder.InitializeCheckers(rulesToApply)

        ' Assigns the backing fields of the read-only auto properties, which can only be set here
        ' in the constructor.
        _PresentationCheckers = builder.PresentationCheckers
        _SlideCheckers = builder.SlideCheckers
        _ShapeCheckers = builder.ShapeCheckers

        _librarySlideV2OutdatedChecker = builder.LibrarySlideV2OutdatedChecker
    End Sub

    Public Sub InformCheckersAboutOutdatedLibraryCache() Implements ICheckersRepository.InformCheckersAboutOutdatedLibraryCache
        ' When the builder supplied no such checker, this call does nothing.
        _librarySlideV2OutdatedChecker?.RefreshCachedSlideDecks()
    End Sub

End Class
End Namespace
