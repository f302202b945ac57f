' Replaces placeholder slides in a PowerPoint presentation in two passes. The first pass finds
' slides marked as slide-clone parts, builds their clones concurrently, then replaces each one
' through the main-thread dispatcher. The second pass finds slides marked as slide-from-library
' parts, inserts their matching stored slide decks at the slide's position, and deletes the
' placeholder slide. The status display shows progress throughout. The slide tracker collects an
' entry for every replacement and sends them once, after both passes finish.
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.PowerPoint.DynamicParts.ShapeParts
Imports LorviLin.Engine.Tracking
Imports LorviLin.Engine.Tools.Async
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.LorviLinTheme.Windows.WaitWindow
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports Ppt = Microsoft.Office.Interop.PowerPoint

Namespace PowerPoint.TemplateWizard.PresentationGeneration.SlideEdition
    Public Class SlidePartsReplacer
        Private ReadOnly _slideDeckMap As ISlidePartToSlideDecks
        Private ReadOnly _slideClonesBuilder As ISlideClonesBuilder

        Private ReadOnly _statusDisplay As IStatusDisplay
        Private ReadOnly _mainThreadDispatcher As IThreadDispatcher

        ''' <summary>
        ''' Created per instance and filled by both passes, so its tracks cover every replacement
        ''' made since construction until SendTracks is called.
        ''' </summary>
        Private ReadOnly _slideTracker As SlideTracker

        Public Sub New(slideDeckMap As ISlidePartToSlideDecks, slideClonesBuilder As ISlideClonesBuilder, statusDisplay As IStatusDisplay, mainThreadDispatcher As IThreadDispatcher)
            _slideDeckMap = slideDeckMap
            _slideClonesBuilder = slideClonesBuilder

            _statusDisplay = statusDisplay
            _mainThreadDispatcher = mainThreadDispatcher

            _slideTracker = New SlideTracker()
        End Sub

        Public Async Function ReplaceAsync(presentation As Ppt.Presentation) As Task
            _statusDisplay.Title = Messages.TemplateWizard.WaitForm.GeneratingSlidesTitle

            ' All clones are built before any slide is modified, so clone parts are read from the
            ' untouched presentation.
            Dim allSlideClones = Await GetSlideClonesAsync(presentation)

            ReplaceSlideCloneParts(allSlideClones)

            ' Library parts are searched only after clone replacement, so they are matched against
            ' the presentation as it stands after the first pass.
            Await ReplaceSlideFromLibraryPartsAsync(presentation)

            _slideTracker.SendTracks()

            _mainThreadDispatcher.Dispatch(
                Sub()
                    ' Runs through the dispatcher like the other PowerPoint changes and assumes
                    ' the presentation still has at least one slide.
                    presentation.Slides(1).Select()
                    Log.Info("Template Wizard: selection set back on first slide")
                End Sub)
        End Function

        Private Sub ReplaceSlideCloneParts(allSlideClones As List(Of SlideClones))
            Dim slideClonesReplaced = 0
            allSlideClones.ForEach(
            Sub(slideClones)
                ' Incremented before formatting, so the message shows a 1-based position, for
                ' example 1 then 2 of 2.
                slideClonesReplaced += 1
                _statusDisplay.Details = String.Format(Messages.TemplateWizard.WaitForm.ReplaceSlideClonePartsDetails, slideClonesReplaced, allSlideClones.Count)
                _mainThreadDispatcher.Dispatch(
                        Sub()
                            slideClones.ReplaceSlideClonePart()
                        End Sub)
                ' Recorded in the same order as the list, which follows slide order.
                _slideTracker.AddSlideClone(slideClones)
            End Sub)
        End Sub


#Region "Replace slide clones"
        Private Shared Function GetSlideCloneParts(presentation As Ppt.Presentation) As IEnumerable(Of SlidePart)
            Dim slidePartFinder = New SlidePartFinder(SlidePartType.SlideClone)
            ' Non-matching slides yield Nothing and are dropped; the query is lazy and runs when
            ' the caller enumerates it.
            Return presentation.SlideList().
                Select(AddressOf slidePartFinder.GetSlidePartIfMatch).
                Where(Function(part) part IsNot Nothing)
        End Function

        Private Async Function GetSlideClonesAsync(presentation As Ppt.Presentation) As Task(Of List(Of SlideClones))
            Dim slideCloneParts = GetSlideCloneParts(presentation)

            ' ToList starts every build at once; Task.WhenAll returns results in the same order as
            ' the tasks, which keeps slide order.
            Dim slideClonesTasks = slideCloneParts.Select(Async Function(part) Await BuildSlideClonesAsync(presentation, part)).ToList()

            Dim slideClonesArray = Await Task.WhenAll(slideClonesTasks)

            Return slideClonesArray.ToList()
        End Function

        Private Async Function BuildSlideClonesAsync(presentation As Ppt.Presentation, slidePart As SlidePart) As Task(Of SlideClones)
            ' Only the ids of the shape parts on the slide are passed, together with the part id,
            ' to the clone builder.
            Dim shapeIds = ShapePartsFinder.GetShapePartsFromSlide(slidePart.Slide).Select(Function(s) s.Id)
            Dim slideClones = Await _slideClonesBuilder.BuildClonesAsync(slidePart.Id, shapeIds)

            Return New SlideClones(presentation, slidePart, slideClones)
        End Function
#End Region

#Region "Replace slides from library"
        Private Async Function ReplaceSlideFromLibraryPartsAsync(presentation As Ppt.Presentation) As Task
            _statusDisplay.Details = Messages.TemplateWizard.WaitForm.AnalysingTemplateDetails

            Dim slideFromLibraryFinder As New SlidePartFinder(SlidePartType.SlideFromLibrary)

            ' Materialised before any slide is deleted, so the count and iteration stay fixed
            ' while slides are removed.
            Dim slidePartsFromLibrary = presentation.SlideList().
                Select(Function(slide) slideFromLibraryFinder.GetSlidePartIfMatch(slide)).
                Where(Function(part) part IsNot Nothing).
                ToList()
            If slidePartsFromLibrary.Any Then Log.Info("Template Wizard: retrieving slides from library")

            Dim i = 0
            For Each slidePartToReplace In slidePartsFromLibrary
                i += 1
                _statusDisplay.Details = String.Format(Messages.TemplateWizard.WaitForm.ReplaceSlideFromLibraryPartsDetails, i, slidePartsFromLibrary.Count)
                ' Each replacement is awaited before the next one starts, so slide insertions and
                ' deletions never overlap and indexes stay consistent.
                Await _mainThreadDispatcher.DispatchAsync(Function() ReplaceSlideFromLibraryPartAsync(slidePartToReplace, presentation))
            Next
        End Function

        Private Async Function ReplaceSlideFromLibraryPartAsync(slidePart As SlidePart, presentation As Ppt.Presentation) As Task
            ' Retrieve corresponding slide decks from the library (based on generated part tags)
            Dim slideDecks = _slideDeckMap.GetSlideDecks(slidePart)

            ' When no deck matches, the placeholder slide is left in place.
            If slideDecks.Any() Then
                For Each slideDeck In slideDecks
                    Await InsertSlideDeckAsync(slidePart.Slide, slideDeck, presentation)

                    ' One tracker entry is added per inserted deck.
                    _slideTracker.AddSlideFromLibrary(slidePart.Id, slideDeck)
                Next
                'Delete the template slide that held the part now that its slide decks are inserted
                slidePart.Slide.Delete()
            End If
        End Function

        Private Shared Async Function InsertSlideDeckAsync(currentSlide As Ppt.Slide, slidesToInsert As ICache(Of IStoredSlideDeck), presentation As Ppt.Presentation) As Task
            ' SlideIndex is read on each call, so it reflects slides already inserted for earlier
            ' decks.
            Dim slideWizard As New SlidesInserter(slidesToInsert, currentSlide.SlideIndex, presentation)
            Await slideWizard.InsertAsync()
        End Function

#End Region
    End Class
End Namespace
