' Copies the slides stored in one or more locally cached slide decks into a PowerPoint
' presentation and selects them afterwards. Insert queues TryInsertAsync on the main thread;
' InsertAsync then passes each deck in turn through InsertSlideDeckAsync, InsertWithAlertsAsync
' and InsertSlidesAsync. InsertSlidesAsync opens the cached source presentation and pastes the
' stored slides with their source formatting. After the paste, linked slides are resolved, footers
' are copied from the master, and tags and counters are updated, all while alerts are turned off.
' InsertAndReplaceAsync uses the same path to insert at an existing slide's position and then
' deletes that slide.
Imports System.Threading.Tasks
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Language
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Extensions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Helpers
Imports LorviLin.Engine.LibraryV2.Insert
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.Tools
Imports LorviLin.Common
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint
Imports LorviLin.Engine.LibraryV2.Tracking
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking
Imports LorviLin.Common.Language.Messages

Namespace LibraryV2.Insert.Slides
    Friend Class SlidesInserter
        Implements IItemsInserter

        ''' <summary>
        ''' Ribbon command id of the Reuse Slides pane. GetPressedMso reads whether the pane is
        ''' shown, and ExecuteMso toggles it.
        ''' </summary>
        Private Const ReuseSlidesIdMso As String = "ReuseSlides"

        ''' <summary>
        ''' Stays 0 unless the three-argument constructor sets it. InsertSlideDeckAsync treats any
        ''' value not above zero as a request for the location after the last selected slide.
        ''' </summary>
        Private ReadOnly _slideIndex As Integer
        Private ReadOnly _presentation As Presentation
        Private ReadOnly _cachedSlideDecks As IEnumerable(Of ICache(Of IStoredSlideDeck))
        ''' <summary>
        ''' Shared by all instances, so the most recent construction sets the value that InsertAsync
        ''' reports to StatsTracker. The three-argument constructor leaves it Nothing.
        ''' </summary>
        Private Shared _userInsertItemExtraStat As LorviLinActions
        Private Shared ReadOnly Tagger As ISlideTagger = New SlideTagger()

        ''' <summary>
        ''' The presentation may be Nothing, in which case InsertAsync falls back to the
        ''' application's active presentation.
        ''' </summary>
        Public Sub New(cachedSlideDeck As ICache(Of IStoredSlideDeck), slideIndex As Integer, presentation As Presentation)
            Me.New(cachedSlideDeck)
            _slideIndex = slideIndex
            _presentation = presentation
        End Sub

        ''' <summary>
        ''' Wraps the single deck in a one-element array so InsertAsync can loop over decks the same
        ''' way in every case.
        ''' </summary>
        Public Sub New(cachedSlideDeck As ICache(Of IStoredSlideDeck), Optional userInsertItemExtraStat As LorviLinActions = Nothing)
            Me.New({cachedSlideDeck}, userInsertItemExtraStat)
        End Sub

        Public Sub New(cachedSlideDecks As IEnumerable(Of ICache(Of IStoredSlideDeck)), Optional userInsertItemExtraStat As LorviLinActions = Nothing)
            _cachedSlideDecks = cachedSlideDecks
            _userInsertItemExtraStat = userInsertItemExtraStat
        End Sub

        Public Sub Insert() Implements IItemsInserter.Insert
            ' The returned task is not awaited, so any error reaches the user only through the
            ' handler in TryInsertAsync.
            Engine.Instance.MainThreadDispatcher.InvokeAsync(Of Task)(AddressOf TryInsertAsync).FireAndForget()
        End Sub


        ''' <summary>
        ''' Returns True only after toggling a pane that was shown. Because it serves as the
        ''' predicate for SuccessiveAttempts, retrying stops once the pane has been closed.
        ''' </summary>
        Private Shared Function CloseReuseSlidesPane() As Boolean
            Dim powerPointCommandBars As CommandBars = Engine.PowerPoint.Application.CommandBars

            If Not powerPointCommandBars.GetPressedMso(ReuseSlidesIdMso) Then
                Return False
            End If

            Log.Info("Close Reuse slides pane")
            powerPointCommandBars.ExecuteMso(ReuseSlidesIdMso)
            Return True
        End Function


        <DebuggerNonUserCode>
        Private Shared Function CurrentOfficeVersionHasReuseSlidesPaneAutomaticDisplay() As Boolean

            ' Versions older than 2016 return False without touching the command bars.
            If OfficeVersionHelper.GetMajorVersionNumber() < OfficeVersionHelper.OfficeVersion.V2016 Then
                Return False
            End If

            Dim powerPointCommandBars As CommandBars = Engine.PowerPoint.Application.CommandBars

            ' The result is ignored here; only whether GetPressedMso throws matters, since a throw
            ' means the command is unavailable.
            Try
                powerPointCommandBars.GetPressedMso(ReuseSlidesIdMso)
                Return True

            Catch
                Return False
            End Try
        End Function

        Private Shared Sub EnsurePresentationWontBeClosed(presentation As Presentation)
            Dim slides As MsPowerPoint.Slides = presentation.Slides
            Dim tags As Tags = presentation.Tags
            ' All three conditions must hold. For example, an existing tag or a second slide means
            ' no tag is added.
            If Not presentation.ReallySaved() AndAlso slides.Count = 1 AndAlso tags.Count = 0 Then
                'if presentation don't know it is not empty 
                'an we are going to paste in no saved presentation 
                'ppt will close presentation so we need to add a tag to ensure ppt won't really close the presentation
                tags.Add("LORVILIN_PRESENTATION_NOT_EMPTY_TAG", "TRUE")
            End If
        End Sub

        Private Shared Function GetSlideRangeToCopy(presentation As Presentation, storedSlides As IStoredSlide()) As SlideRange
            ' Looks up each stored slide in the source presentation and takes its current index,
            ' keeping the order of storedSlides in the resulting range.
            Dim slidesIndexes As Integer() = (
                From storedSlide As IStoredSlide
                In storedSlides
                Select storedSlide.GetSlide(presentation).SlideIndex).ToArray()
            Dim slides As MsPowerPoint.Slides = presentation.Slides
            Return slides.Range(slidesIndexes)
        End Function

        Private Shared Function GetInsertLocation() As Integer
            Dim insertLocation As Integer = ToolsPpt.GetInsertionLocationAfterLastSelectedSlide(Engine.PowerPoint.Application)
            ' -1 means the current view offers no insertion point, and it becomes a user-facing
            ' exception.
            If insertLocation = -1 Then
                Throw New ImpossibleActionMessageException(Messages.PowerPoint.WrongPptView)
            End If
            Return insertLocation
        End Function

        ''' <summary>
        ''' Update date and footer format => since ppt doesn't do it automatically
        ''' </summary>
        ''' <param name="slides">inserted slides</param>
        Friend Shared Sub UpdateFooters(presentation As Presentation, slides As SlideRange)
            ' The master's header and footer settings serve as the reference copied onto each
            ' inserted slide.
            Dim master As Master = presentation.SlideMaster
            Dim headersFooters As HeadersFooters = master.HeadersFooters
            For Each slide As Slide In slides
                UpdateFooters(slide, headersFooters)
            Next
        End Sub

        Private Shared Sub UpdateFooters(slide As Slide, masterFooters As HeadersFooters)
            Dim headersFooter As HeadersFooters = slide.HeadersFooters
            Try
                Dim dateAndTime As HeaderFooter = headersFooter.DateAndTime

                ' Comparing against msoFalse means both msoTrue and mixed values count as visible.
                ' Hidden placeholders are left unchanged.
                If dateAndTime.Visible <> MsoTriState.msoFalse Then
                    Dim dateAndTimeMaster As HeaderFooter = masterFooters.DateAndTime
                    dateAndTime.UseFormat = dateAndTimeMaster.UseFormat
                    dateAndTime.Text = dateAndTimeMaster.Text
                End If

                Dim footer As HeaderFooter = headersFooter.Footer
                If footer.Visible <> MsoTriState.msoFalse Then
                    Dim footerMaster As HeaderFooter = masterFooters.Footer
                    footer.Text = footerMaster.Text
                End If
            Catch ex As Exception
                Log.Fatal("UpdateFooters", ex)
            End Try
        End Sub

        Private Shared Sub SelectSlides(slides As List(Of SlideRange), presentation As Presentation, activeWindow As DocumentWindow)
            If slides.Count = 0 Then Return
            ' Returns Nothing when every range is Nothing or empty, and that value is passed to
            ' TrySelectSlides unchanged.
            Dim rangeToSelect As SlideRange = MergeSlideRanges(presentation, slides)
            ToolsPpt.TrySelectSlides(rangeToSelect, activeWindow)
        End Sub

        Private Shared Function MergeSlideRanges(presentation As Presentation, slideRanges As List(Of SlideRange)) As SlideRange
            Dim indexes As Integer() = GetSlideIndexes(slideRanges).ToArray()
            ' For example, ranges holding slides 2 and 3 and slide 4 give indexes {2,3,4} and a
            ' single range over all three.
            Return If(indexes.Any, presentation.Slides.Range(indexes), Nothing)
        End Function

        Private Shared Function GetSlideIndexes(slideRanges As List(Of SlideRange)) As IEnumerable(Of Integer)
            Dim slideIndexes As New List(Of Integer)
            ' A Nothing entry comes from a deck whose insertion returned Nothing, and it is
            ' skipped.
            For Each slideRange As SlideRange In slideRanges.Where(Function(slidesSet) slidesSet IsNot Nothing)
                For Each slide As Slide In slideRange
                    slideIndexes.Add(slide.SlideIndex)
                Next
            Next
            Return slideIndexes
        End Function

        Private Shared Function IsLinkedSlide(slideInformation As LibrarySlideInfo, cachedSlideDeck As ICache(Of IStoredSlideDeck)) As Boolean
            ' A slide counts as linked when its stored id differs from the deck being inserted. A
            ' slide without library info is never linked.
            Return slideInformation IsNot Nothing AndAlso slideInformation.StoredItemId <> cachedSlideDeck.StoredItem.Id
        End Function

        Private Shared Sub AdjustTagsForLinkedSlide(oldSlideInformation As LibrarySlideInfo, newSlide As Slide)
            ' The new slide's own info is saved in linked form first, then the replaced slide's
            ' info is saved onto the new slide. The second save depends on this order.
            Dim newSlideInformation As LibrarySlideInfo = LibrarySlideInfo.GetInformation(newSlide).AsLinkedSlideInfo()
            newSlideInformation.Save(newSlide)
            oldSlideInformation.Save(newSlide)
        End Sub

        Private Async Function TryInsertAsync() As Task
            Try
                Await InsertAsync()
            Catch ex As Exception
                Engine.Instance.HandleException(ex, "Insert slide deck", True)
            End Try
        End Function

        Public Async Function InsertAsync() As Task
            Dim app As Application = Engine.PowerPoint.Application
            ' _presentation is Nothing for the constructors that take no presentation.
            Dim presentation As Presentation = If(_presentation, app.ActivePresentation)
            Dim activeWindow As DocumentWindow = app.ActiveWindow
            Dim slidesRanges As New List(Of SlideRange)()
            Try
                ' Decks are inserted one after another, each awaited. With _slideIndex at 0, the
                ' location is recomputed from the current selection for each deck.
                For Each cachedSlideDeck As ICache(Of IStoredSlideDeck) In _cachedSlideDecks
                    slidesRanges.Add(Await InsertSlideDeckAsync(cachedSlideDeck, _slideIndex, presentation))
                Next
            Finally
                SelectSlides(slidesRanges, presentation, activeWindow)
                If slidesRanges.Any() Then StatsTracker.TrackSingleAction(_userInsertItemExtraStat)
            End Try
            NinjectHelpers.NinjectKernel.Get(Of ILockedSlideWatermarker)().RemovePresentationWatermarks(presentation)
        End Function

        Private Shared Async Function InsertSlideDeckAsync(cachedSlideDeck As ICache(Of IStoredSlideDeck), slideIndex As Integer, presentation As Presentation) As Task(Of SlideRange)
            Dim errorMessage As String = String.Format(Messages.LibraryV2.Insert.CouldNotInsertSlideDeck, cachedSlideDeck.StoredItem.Name)
            ' For example, slideIndex 3 inserts at 3, while 0 asks GetInsertLocation, which may
            ' throw in an unsuitable view.
            Dim insertLocation As Integer = If(slideIndex > 0, slideIndex, GetInsertLocation())
            Dim slides As SlideRange = Await InsertWithAlertsAsync(insertLocation, cachedSlideDeck, errorMessage, presentation)
            Tagger.ManageTagsInInsertedSlides(slides, cachedSlideDeck.StoredItem, cachedSlideDeck.CachedStorageUnit.DistantPath.PathAsString)
            NinjectHelpers.NinjectKernel.Get(Of IInsertionsCounter)().IncrementCounter(cachedSlideDeck.StoredItem)
            slides.ToList().SendStatsCountingDynamicLibraryItems(LorviLinActions.LibSlideInserted)
            Return slides
        End Function

        Private Shared Async Function InsertWithAlertsAsync(insertLocation As Integer, cachedSlideDeck As ICache(Of IStoredSlideDeck), errorMessage As String, presentation As Presentation) As Task(Of SlideRange)
            NinjectHelpers.NinjectKernel.Get(Of ILibraryInsertionTracking)().TrackInsertion(cachedSlideDeck)
            Dim app As Application = Engine.PowerPoint.Application
            Dim activePresentation As Presentation = If(presentation, app.ActivePresentation)
            ' The previous alert level is saved here and restored in Finally, whether insertion
            ' succeeds or fails.
            Dim displayAlert As PpAlertLevel = Engine.PowerPoint.Application.DisplayAlerts
            Engine.PowerPoint.Application.DisplayAlerts = PpAlertLevel.ppAlertsNone
            Try
                ' Must run before pasting, because the paste could otherwise close a fresh unsaved
                ' single-slide presentation.
                EnsurePresentationWontBeClosed(activePresentation)
                Dim insertedSlidesRange As SlideRange = Await InsertSlidesAsync(activePresentation, cachedSlideDeck, insertLocation)
                ' Called before the Nothing check below, so it may receive Nothing when nothing
                ' was copied.
                Call New SubsectionMarkersHandler().RemoveFromSlidesIfNeeded(insertedSlidesRange)

                If insertedSlidesRange Is Nothing Then Return Nothing

                ' InsertSlidesAsync is passed as the delegate so that linked decks go through the
                ' same copy path. The range this returns replaces the one from the first paste.
                Dim linkedSlidesInserter As New LinkedSlideInserter(activePresentation, insertedSlidesRange.ToList(), cachedSlideDeck.StoredItem.SubItems, NinjectHelpers.NinjectKernel.Get(Of ILocalCache)().GetElementsById(Of IStoredSlideDeck)(), New LinkedSlideInserter.SlideInsertionAsyncDelegate(AddressOf InsertSlidesAsync))
                insertedSlidesRange = Await linkedSlidesInserter.UpdateLinkedSlidesAsync()
                UpdateFooters(activePresentation, insertedSlidesRange)
                If CurrentOfficeVersionHasReuseSlidesPaneAutomaticDisplay() Then
                    Log.Info("Check if Reuse slides pane is opening")

                    ' Up to 30 attempts 250 ms apart, about 7.5 seconds in all. It is not awaited,
                    ' so insertion returns while the pane is still being watched.
                    SuccessiveAttempts.RunUntilTrueAsync(AddressOf CloseReuseSlidesPane, TimeSpan.FromMilliseconds(250), 30).FireAndForget()
                End If

                Return insertedSlidesRange
            Catch ex As Exception
                ' Every failure is rethrown with the deck-specific message, and the original
                ' exception is kept as the inner one.
                Throw New ErrorMessageException(errorMessage, ex)
            Finally
                Engine.PowerPoint.Application.DisplayAlerts = displayAlert
            End Try
        End Function

        Friend Shared Async Function InsertSlidesAsync(activePresentation As Presentation, cachedSlideDeck As ICache(Of IStoredSlideDeck), insertLocation As Integer) As Task(Of SlideRange)
            Dim slidesRange As SlideRange
            ' The wrapper is disposed when the Using block ends, so the copy must finish inside
            ' it.
            Using cachedStoragePresentation As CachedStoragePresentationWrapper = CachedStoragePresentationWrapper.Build(cachedSlideDeck.CachedStorageUnit.LocalFolder)
                slidesRange = GetSlideRangeToCopy(cachedStoragePresentation.Presentation, cachedSlideDeck.StoredItem.SubItems)
                If slidesRange Is Nothing Then
                    Return Nothing
                End If
                ' Awaiting inside the Using block keeps the source presentation open until the
                ' paste completes.
                Return Await KeepSourceFormattingCopier.CopyPasteSlidesKeepFormattingAsync(slidesRange, activePresentation, insertLocation)
            End Using
        End Function

        Public Shared Async Function InsertAndReplaceAsync(slideToReplace As Slide, cachedSlideDeck As ICache(Of IStoredSlideDeck)) As Task
            Log.Info("replacing by slide lib element : start")
            Dim slideIndex As Integer = slideToReplace.SlideIndex
            If slideIndex = -1 Then
                UserDialog.ShowMsgBox(Messages.PowerPoint.WrongPptView, MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.Exclamation, Messages.Instance.Common.TitleActionImpossible)
                Return
            End If

            ' Read before inserting, because slideToReplace is deleted at the end.
            Dim slideInformation As LibrarySlideInfo = LibrarySlideInfo.GetInformation(slideToReplace)
            ' Passing Nothing makes InsertWithAlertsAsync use the active presentation.
            Dim slides As SlideRange = Await InsertWithAlertsAsync(slideIndex, cachedSlideDeck, "Error while fix", Nothing)

            Tagger.ManageTagsInInsertedSlides(slides, cachedSlideDeck.StoredItem, cachedSlideDeck.CachedStorageUnit.DistantPath.PathAsString)
            ' SlideRange indexing is 1-based, so only the first inserted slide receives the
            ' adjusted tags.
            If IsLinkedSlide(slideInformation, cachedSlideDeck) Then AdjustTagsForLinkedSlide(slideInformation, slides(1))
            ' Deletion comes last, so the original slide remains if insertion or tagging throws.
            slideToReplace.Delete()
            Log.Info("Replacing by slide lib element : success")
        End Function
    End Class
End Namespace
