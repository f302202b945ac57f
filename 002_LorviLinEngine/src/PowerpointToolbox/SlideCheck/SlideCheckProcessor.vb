' Runs the configured slide checks over a PowerPoint presentation and gathers their warnings into
' one list. The checks go level by level: first the presentation, then each non-TOC slide, then
' every shape and sub-shape on that slide. Each location is passed to the matching checkers from
' the repository, and the cancellation token is tested before each checker runs. The shared
' CurrentAction property and its event report progress text, which is reset to empty when a run or
' a synchronization finishes. Shared helpers detect library slides or shapes, and can force a
' blocking library cache synchronization before the outdated-slide check runs.
Imports Ninject
Imports LorviLin.Common
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Settings
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.Synchronization
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Adapters
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Checkers
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Locations
Imports LorviLin.Engine.PowerpointToolbox.SlideCheck.Warnings
Imports LorviLin.Engine.PowerPoint.SlideCheck.Checkers.FontStyleCheck
Imports LorviLin.Engine.Tools

Namespace PowerpointToolbox.SlideCheck
    Friend Class SlideCheckProcessor
        Private ReadOnly _cancellationToken As Threading.CancellationToken
        Public ReadOnly Property CheckersRepository As ICheckersRepository

        Private Shared _currentAction As String

        ''' <summary>
        ''' Shared by every instance, and the setter raises CurrentActionChanged on every
        ''' assignment, even when the text is unchanged.
        ''' </summary>
        Public Shared Property CurrentAction As String
            Get
                Return _currentAction
            End Get
            Private Set(value As String)
                _currentAction = value
                RaiseEvent CurrentActionChanged()
            End Set
        End Property

        Public Shared Event CurrentActionChanged()

        ''' <summary>
        ''' Shared list of the active-window view types to check for: the normal view and the
        ''' outline view.
        ''' </summary>
        Public Shared ReadOnly Checklist As PowerpointEngineCheckList = New PowerpointEngineCheckList(True, True) With {
            .CheckForActiveWindowView = New List(Of Microsoft.Office.Interop.PowerPoint.PpViewType) From {Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewNormal, Microsoft.Office.Interop.PowerPoint.PpViewType.ppViewOutline}
        }

        ''' <summary>
        ''' Leaves the cancellation token at its default value, which can never be cancelled, so the
        ''' ThrowIfCancellationRequested calls never throw for processors built this way.
        ''' </summary>
        Public Sub New(checkersRepository As ICheckersRepository)
            Me.CheckersRepository = checkersRepository
        End Sub

        Public Sub New(cancellationToken As Threading.CancellationToken, ParamArray rules As Rule())
            _cancellationToken = cancellationToken
            CheckersRepository = New CheckersRepository(rules)
        End Sub

        ''' <summary>
        ''' Checks whichever presentation is active in the running PowerPoint application at the
        ''' time of the call.
        ''' </summary>
        Public Function CheckPresentation() As List(Of IWarning(Of ILocation))
            Dim presentation = Engine.PowerPoint.Application.ActivePresentation
            Return RunAllChecks(presentation)
        End Function

        ''' <summary>
        ''' Builds a repository holding only the LibrarySlideOutdated rule and synchronizes the
        ''' library cache first if any slide carries edition info. It then reports whether that rule
        ''' produced a warning.
        ''' </summary>
        Public Shared Function HasOutdatedSlides(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As Boolean
            Dim rules As Rule() = New Rule() {Rule.LibrarySlideOutdated}
            Dim checkersRepository As CheckersRepository = New CheckersRepository(rules)

            Dim presentationAdapter As PresentationAdapter = New PresentationAdapter(presentation)
            If PresentationContainsLibrarySlides(presentationAdapter) Then ForceSynchronization(checkersRepository)

            Return HasOutdatedSlides(presentationAdapter, checkersRepository)
        End Function

        Private Shared Function HasOutdatedSlides(presentationAdapter As PresentationAdapter, checkersRepository As CheckersRepository) As Boolean
            ' Single throws if the repository yields zero presentation checkers or more than one.
            Dim presentationChecker As IChecker(Of PresentationLocation) = checkersRepository.PresentationCheckers.Single()

            Dim warnings = presentationChecker.Check(New PresentationLocation(presentationAdapter))
            Return warnings.Any()
        End Function

        Private Shared Function PresentationContainsLibrarySlides(presentation As PresentationAdapter) As Boolean
            ' A slide counts as a library slide when its EditionInfo is set.
            Return presentation.AllSlides.Any(Function(slide) slide.EditionInfo IsNot Nothing)
        End Function

        ''' <summary>
        ''' OrElse skips the per-shape scan as soon as a library slide has been found.
        ''' </summary>
        Public Shared Function PresentationContainsLibraryItems(presentation As PresentationAdapter) As Boolean
            Return PresentationContainsLibrarySlides(presentation) OrElse
                   presentation.AllSlides.Any(AddressOf ContainsLibraryShape)
        End Function

        Private Shared Function ContainsLibraryShape(slide As ISlideAdapter) As Boolean
            Return slide.Shapes.Any(Function(shape) shape.IsLibraryShape)
        End Function

        Private Function RunAllChecks(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As List(Of IWarning(Of ILocation))
            Dim warnings As New List(Of IWarning(Of ILocation))

            Dim presentationAdapter As New PresentationAdapter(presentation)

            CurrentAction = Messages.PowerPoint.SlideCheck.PresentationIsBeingProcessed
            AddPresentationChecks(warnings, presentationAdapter)

            Log.Info($"found {presentationAdapter.SlidesWithoutToc.Count} slides that are not TOC slides, running checks on them.")

            For Each slide As ISlideAdapter In presentationAdapter.SlidesWithoutToc
                ' The numerator is the slide's own index and the denominator counts all slides,
                ' TOC slides included. With 10 slides where slide 3 is a TOC, progress goes from
                ' slide 2 straight to slide 4, still out of 10.
                CurrentAction = String.Format(Messages.PowerPoint.SlideCheck.SlideIsBeingProcessed, slide.Index, presentationAdapter.AllSlides.Count)

                Dim slideLocation As New SlideLocation(slide)
                ' A fresh map is made for each slide, so text warnings are grouped by shape ID
                ' only within this slide. AddSlideChecks gives this map to the font style checker,
                ' and AddShapeChecks gives the text checker its per-shape lists from it. Slide
                ' checks run before the slide's shape checks.
                Dim textWarningsByShapeID As New WarningsByShapeIdMap()

                AddSlideChecks(warnings, slideLocation, textWarningsByShapeID)

                ' The callback gets parent as Nothing for a top-level shape and as the containing
                ' shape for a nested one, and this decides whether the shape is treated as a
                ' sub-shape.
                slide.ApplyOnShapesAndSubShapes(Sub(shape, parent)
                                                    Dim location As New ShapeLocation(shape, slideLocation, parent)
                                                    AddShapeChecks(warnings, location, parent IsNot Nothing, textWarningsByShapeID)
                                                End Sub)
            Next

            CurrentAction = String.Empty

            Return warnings
        End Function

        Public Shared Sub ForceSynchronization(checkersRepository As ICheckersRepository)
            Dim libraryRootsController As ILibraryRootsController = Tools.NinjectHelpers.NinjectKernel.Get(Of ILibraryRootsController)
            ' The roots are fetched before the recency test, so they are read even when no
            ' synchronization follows.
            Dim roots = libraryRootsController.GetLibraryRoots().ToList()

            Dim syncSystem As ISyncSystem = Tools.NinjectHelpers.NinjectKernel.Get(Of ISyncSystem)
            ' When the cache was synchronized recently, the method returns without touching
            ' CurrentAction or the checkers.
            If syncSystem.CacheHasBeenSynchronizedRecently() Then
                Return
            End If
            Dim action = Messages.PowerPoint.SlideCheck.LibraryCacheSynchronizing
            CurrentAction = action
            ' Blocks the caller until synchronization of all library roots completes, and only
            ' then notifies the repository's checkers.
            syncSystem.PerformBlockingSynchronizationUntilCompletion(roots)
            checkersRepository.InformCheckersAboutOutdatedLibraryCache()
            CurrentAction = String.Empty
        End Sub

        Private Sub AddPresentationChecks(warnings As List(Of IWarning(Of ILocation)), presentation As IPresentationAdapter)
            Dim location As New PresentationLocation(presentation)
            For Each checker As IChecker(Of PresentationLocation) In CheckersRepository.PresentationCheckers
                ' Tested before each checker, so a cancelled run stops with an
                ' OperationCanceledException between checkers.
                _cancellationToken.ThrowIfCancellationRequested()
                warnings.AddRange(checker.Check(location))
            Next
        End Sub

        Private Sub AddSlideChecks(warnings As List(Of IWarning(Of ILocation)), slide As SlideLocation, textWarnings As WarningsByShapeIdMap)
            For Each checker As IChecker(Of SlideLocation) In CheckersRepository.SlideCheckers
                ' A checker may be wrapped in CheckerCatchingExceptions, so it is unwrapped before
                ' the type test. The map is set on the inner checker, while Check still runs
                ' through the wrapper.
                Dim fontStyleChecker = TryCast(TryGetInnerChecker(checker), FontStyleChecker)
                If fontStyleChecker IsNot Nothing Then
                    fontStyleChecker.WarningsByShapeID = textWarnings
                End If
                _cancellationToken.ThrowIfCancellationRequested()
                warnings.AddRange(checker.Check(slide))
            Next
        End Sub

        Friend Sub AddShapeChecks(warnings As List(Of IWarning(Of ILocation)), shapeLocation As IShapeLocation, isSubShape As Boolean, textWarningsByShapeID As WarningsByShapeIdMap)
            For Each checker As IChecker(Of IShapeLocation) In CheckersRepository.ShapeCheckers
                _cancellationToken.ThrowIfCancellationRequested()

                ' Text checkers run on every shape, sub-shapes included, and each one gets the
                ' warning list for the current shape ID, created on first use. Every other shape
                ' checker is skipped for sub-shapes. For example, in a group visited with no
                ' parent that holds two shapes, every checker runs on the group but only text
                ' checkers run on the two children.
                Dim textChecker = TryCast(TryGetInnerChecker(checker), TextChecker)

                If textChecker IsNot Nothing Then
                    textChecker.WarningList = textWarningsByShapeID.GetOrCreate(shapeLocation.ShapeID)
                ElseIf isSubShape Then
                    Continue For
                End If

                warnings.AddRange(checker.Check(shapeLocation))
            Next
        End Sub

        ''' <summary>
        ''' Returns the wrapped checker when given a CheckerCatchingExceptions wrapper, and the
        ''' checker itself otherwise. The result is typed as Object so that callers can TryCast it
        ''' to the concrete checker they need.
        ''' </summary>
        Private Shared Function TryGetInnerChecker(Of T As {ILocation})(checker As IChecker(Of T)) As Object
            Dim checkerCatchingExceptions As CheckerCatchingExceptions(Of T) = TryCast(checker, CheckerCatchingExceptions(Of T))
            Return If(checkerCatchingExceptions IsNot Nothing, checkerCatchingExceptions.InnerChecker, checker)
        End Function
    End Class
End Namespace
