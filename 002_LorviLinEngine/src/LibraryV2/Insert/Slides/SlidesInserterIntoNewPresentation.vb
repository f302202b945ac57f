' Turns a freshly opened copy of a stored slide deck into a clean presentation. It keeps only
' slides whose IDs belong to the cached deck, drops every section, and deletes designs whose
' master is used neither by a remaining slide nor by the TOC. It then updates the version tag,
' strips subsection markers, runs the linked-slide update, tags the slides and records counters
' and stats. Slides are pruned before masters are cleaned, so masters that only removed slides
' used are dropped too. Insert only queues TryInsertAsync on the main-thread dispatcher and does
' not wait for it.
Imports LorviLin.Common
Imports LorviLin.Common.Extensions
Imports LorviLin.Engine.LibraryV2.Storage
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats

Namespace LibraryV2.Insert.Slides
    Friend Class SlidesInserterIntoNewPresentation
        Implements IItemsInserter

        ''' <summary>
        ''' Supplies the slide IDs to keep, the sub-items for the linked-slide update, and the
        ''' distant path written into slide tags.
        ''' </summary>
        Private ReadOnly _cachedSlideDeck As ICache(Of IStoredSlideDeck)
        Private ReadOnly _newPresentation As MsPowerPoint.Presentation
        Private ReadOnly _subsectionMarkersRemover As ISubsectionMarkersRemover
        ''' <summary>
        ''' Tracked once at the very end; it is 0 when the caller omits it.
        ''' </summary>
        Private ReadOnly _userInsertItemExtraStat As Stats.Tracking.LorviLinActions

        Public Sub New(ByVal cachedSlideDeck As ICache(Of IStoredSlideDeck),
                       ByVal newPresentation As MsPowerPoint.Presentation,
                       ByVal subsectionMarkersRemover As ISubsectionMarkersRemover,
                       Optional ByVal userInsertItemExtraStat As Stats.Tracking.LorviLinActions = 0)
            _cachedSlideDeck = cachedSlideDeck
            _newPresentation = newPresentation
            _subsectionMarkersRemover = subsectionMarkersRemover
            _userInsertItemExtraStat = userInsertItemExtraStat
        End Sub

        Public Sub Insert() Implements IItemsInserter.Insert
            ' The call returns at once, and the caller never sees failures: TryInsertAsync catches
            ' them and passes them to the engine's exception handler.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(AddressOf TryInsertAsync).FireAndForget()
        End Sub

        Private Sub RemoveSectionsAndUnrelatedSlides()
            ' Remove unrelated slides
            RemoveNotConcernedSlides()

            ' Remove sections if any
            RemoveSections()
        End Sub

        Private Sub RemoveNotConcernedSlides()
            ' Remove unrelated slides from the new presentation
            Dim allSlideIds As List(Of Integer) = _cachedSlideDeck.StoredItem.SubItems.Select(Function(s) s.SlideID).ToList
            ' The loop runs backwards because deleting a slide shifts later indices. Going forward
            ' with slides A, B, C and deleting A, B would move to index 1 and be skipped.
            For i = _newPresentation.Slides.Count To 1 Step -1
                Dim currentSlide As MsPowerPoint.Slide = _newPresentation.Slides(i)
                If Not allSlideIds.Contains(currentSlide.SlideID) Then
                    currentSlide.Delete()
                End If
            Next
        End Sub

        Private Sub RemoveSections()
            Dim newPresentationSections = _newPresentation.SectionProperties
            ' The loop also runs backwards so indices stay valid. False as the second argument
            ' deletes only the section and keeps its slides.
            For sectionIndex = newPresentationSections.Count To 1 Step -1
                newPresentationSections.Delete(sectionIndex, False)
            Next

            ' All slides may have been pruned, and then Slides(1) would fail.
            If _newPresentation.HasSlides Then
                _newPresentation.Slides(1).Select()
            End If
        End Sub

        Private Sub CleanMasters()
            Dim usedMasters As New HashSet(Of MsPowerPoint.Master)

            ' Remove unused masters
            For Each slide As MsPowerPoint.Slide In _newPresentation.SlideList
                ' The set holds each master once, however many slides share it.
                usedMasters.Add(slide.Master)
            Next
            ' The TOC master is kept even when no remaining slide uses it.
            Dim tocMaster As MsPowerPoint.Master = GetTocMaster()
            If tocMaster IsNot Nothing Then
                usedMasters.Add(tocMaster)
            End If

            For Each currentDesign As MsPowerPoint.Design In _newPresentation.DesignsList
                If Not usedMasters.Contains(currentDesign.SlideMaster) Then
                    currentDesign.Delete()
                End If
            Next
        End Sub

        Private Function GetTocMaster() As MsPowerPoint.Master
            ' If the TOC master is absent, the presentation is repaired from the template when the
            ' controller says it is needed, and the lookup is retried. The result can still be
            ' Nothing, which CleanMasters allows for.
            Dim result As MsPowerPoint.Master = _newPresentation.TocMaster
            If result Is Nothing Then
                ' We did not find the TOC master. Maybe the TOC layout is missing because the TOC is too old
                ' Enforce the latest version of the TOC by repairing the presentation first
                Dim tocController As PowerpointToolbox.TOCV3.TocController = PowerpointToolbox.TOCV3.TocControllerProvider.GetActiveController(_newPresentation)
                If tocController.IsTemplateReloadNecessary() Then
                    tocController.RepairPresentationFromTemplate()
                End If

                result = _newPresentation.TocMaster
            End If


            Return result
        End Function

        Private Sub UpdateVersionTag()
            PowerpointToolbox.Templates.Template.UpdateVersionTag(_newPresentation)
        End Sub

        Private Sub TagInsertedSlides()
            Dim insertedSlides As MsPowerPoint.SlideRange = _newPresentation.Slides.Range()
            Dim slideTagger As New SlideTagger
            ' Every slide now in the presentation is tagged, including any added by the
            ' linked-slide update.
            slideTagger.ManageTagsInInsertedSlides(insertedSlides, _cachedSlideDeck.StoredItem, _cachedSlideDeck.CachedStorageUnit.DistantPath.PathAsString)
        End Sub

        Private Async Function TryInsertAsync() As Task
            Try
                Await InsertAsync()
            Catch ex As Exception
                Engine.Instance.HandleException(ex, "Insert slide deck into new presentation", True)
            End Try
        End Function

        ''' <summary>
        ''' This is public. A caller that awaits it directly gets exceptions back, unlike Insert.
        ''' </summary>
        Public Async Function InsertAsync() As Task
            RemoveSectionsAndUnrelatedSlides()
            CleanMasters()
            UpdateVersionTag()
            ' This runs after pruning, so markers are removed only from slides that are kept.
            _subsectionMarkersRemover.RemoveFromSlidesIfNeeded(_newPresentation.Slides.Range())

            ' Takes a snapshot of the slides before the linked-slide update changes the
            ' presentation.
            Dim allSourceSlides As List(Of MsPowerPoint.Slide) = _newPresentation.Slides.ToList
            Dim linkedSlidesUpdater As New LinkedSlideInserter(_newPresentation,
                                                               allSourceSlides,
                                                               _cachedSlideDeck.StoredItem.SubItems,
                                                               NinjectHelpers.NinjectKernel.Get(Of ILocalCache).GetElementsById(Of IStoredSlideDeck),
                                                               AddressOf SlidesInserter.InsertSlidesAsync)
            Await linkedSlidesUpdater.UpdateLinkedSlidesAsync()

            TagInsertedSlides()

            NinjectHelpers.NinjectKernel.Get(Of IInsertionsCounter).IncrementCounter(_cachedSlideDeck.StoredItem)

            ' Stats generation:
            Dim allInsertedSlides As List(Of MsPowerPoint.Slide) = _newPresentation.Slides.ToList
            ' The slide list is read again here, so the stats cover whatever the linked-slide
            ' update left in place.
            Helpers.SlidesDynamicLibraryItemsHelper.SendStatsCountingDynamicLibraryItems(allInsertedSlides, Stats.Tracking.LorviLinActions.slidesAccess)

            ' Track additional "action" stat (like the Catalog)
            Stats.Tracking.StatsTracker.TrackSingleAction(_userInsertItemExtraStat)
        End Function
    End Class
End Namespace
