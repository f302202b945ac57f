' Publishes PowerPoint slides into a slide-deck library file, where each library item is one
' section of a stored presentation. The add paths record the chosen slide indexes, run checks and
' handle OLE links, then work on a temporary OpenXML copy of the source. They paste the slides as
' new sections at the end of a temporary copy of the local content file, extract stored items from
' those sections and publish the file with the updated item list. The replace paths paste new
' slides after the old section under its title, delete the old section and carry over the old
' item's Id and Tags. A delegate lets one add pipeline serve both the single-deck mode and the
' one-item-per-slide mode, with either the plain or the linked slide tagger.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports LorviLin.Common
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Language
Imports LorviLin.Common.Logging
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Storage.LocalCache
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.PowerPoint.ShapeManipulation.Locker
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck

Friend Class SlideDeckPresentationEditor
    Inherits LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.PowerPointEditor(Of IStoredSlideDeck)

    ''' <summary>
    ''' Applied to the slides being added or edited, always on a temporary copy, before they are
    ''' pasted into the library content.
    ''' </summary>
    Private ReadOnly _subsectionMarkersRemover As LibraryV2.SubsectionMarkers.ISubsectionMarkersRemover

    Public Sub New(fileName As String, publishFolderPath As LorviLin.Common.Helpers.StructuredPath, subsectionMarkersRemover As LibraryV2.SubsectionMarkers.ISubsectionMarkersRemover)
        MyBase.New(fileName, publishFolderPath)
        _subsectionMarkersRemover = subsectionMarkersRemover
    End Sub

    ''' <summary>
    ''' Removes the item's section together with its slides, because the second argument to
    ''' SectionProperties.Delete is True, so no orphan slides stay in the library presentation.
    ''' </summary>
    Protected Overrides Sub DeleteFromPresentation(storedItem As IStoredItem, presentation As MsPowerPoint.Presentation)
        Dim storedSlideDeck = CType(storedItem, IStoredSlideDeck)

        Dim sectionIndex = storedSlideDeck.GetSectionIndex(presentation)
        With presentation.SectionProperties
            .Delete(sectionIndex, True)
        End With
    End Sub

    ''' <summary>
    ''' Only the section title changes, so the slides and the section index stay the same.
    ''' </summary>
    Protected Overrides Sub RenameInPresentation(storedItem As IStoredSlideDeck, presentation As MsPowerPoint.Presentation, newName As String)
        Dim sectionIndex As Integer = storedItem.GetSectionIndex(presentation)
        presentation.SectionProperties.Rename(sectionIndex, newName)
    End Sub

    ''' <summary>
    ''' Contract shared by AddIndividuallyAsync and AddAsDeckAsync. The returned tuple holds the
    ''' stored item reported to the caller and the count that the public add methods pass to stats
    ''' tracking.
    ''' </summary>
    Private Delegate Function AddSelectedItemsAsync(activePresentation As MsPowerPoint.Presentation, sourcePresentationCopy As MsPowerPoint.Presentation, indexesOfSlidesToAdd As Integer(),
            copyOfSlideRangeToAdd As MsPowerPoint.SlideRange, cachedStorageUnit As ICachedStorageUnit, tagger As LibraryV2.Insert.Slides.ISlideTagger) _
        As Task(Of (IStoredItem, Integer))

    ''' <summary>
    ''' Picks the same slide indexes in the temporary copy, so the result holds copied slides rather
    ''' than the user's originals.
    ''' </summary>
    Private Shared Function GetCopyOfSlideRangeToAdd(indexesOfSlidesToAdd As IEnumerable(Of Integer), sourcePresentationCopy As Tools.TemporaryDocument.TemporaryPresentation) As MsPowerPoint.SlideRange
        With sourcePresentationCopy.Presentation.Slides
            Return .Range(indexesOfSlidesToAdd)
        End With
    End Function

    ''' <summary>
    ''' Appends at Count + 1, so the new slides always follow every existing slide. For example,
    ''' with 10 slides in the destination the paste starts at slide 11 and the new section begins
    ''' there. The returned index is the section that the extractor reads next.
    ''' </summary>
    Private Shared Function AddSectionAndReturnIndex(destinationPresentation As MsPowerPoint.Presentation, slidesToBeAdded As MsPowerPoint.SlideRange, slidesToBeAddedCopy As MsPowerPoint.SlideRange) As Integer
        Dim slideIndexToPasteSlides As Integer = destinationPresentation.Slides.Count + 1
        Tools.KeepSourceFormattingCopier.CopyPasteSlidesKeepFormatting(slidesToBeAdded, destinationPresentation, slideIndexToPasteSlides, slidesToBeAddedCopy)
        Return SectionsController.AddSectionBeforeSlide(destinationPresentation.SectionProperties, slideIndexToPasteSlides, slidesToBeAdded(1))
    End Function

    ''' <summary>
    ''' Only builds and shows the modal replace window. The replacement itself runs later through
    ''' SlidesReplacer objects created by the two factories, which call back into InnerEditAsync.
    ''' </summary>
    Public Overrides Function ReplaceWithWindowAsync(cachedItem As ICache(Of IStoredItem), requirementsSequence As Tools.UI.Validation.Requirements.RequirementsSequence) As Task

        Log.Info("Started")

        Dim cachedDeck = TryCast(cachedItem, ICache(Of IStoredSlideDeck))

        ' Factory for ordinary replacement, which tags pasted slides with the plain SlideTagger.
        Dim publisherFactory = New SlidePublisherFactory(
            Function(presentation, slideRange) New SlidesReplacer(presentation, slideRange, requirementsSequence,
                                                                  AddressOf InnerEditAsync, cachedDeck,
                                                                  New LibraryV2.Insert.Slides.SlideTagger).WithStatsTracking(LorviLinActions.LibReplaceBySlides))

        ' Factory for linked replacement, whose tagger is bound to the Id of the stored item being
        ' replaced.
        Dim linkedPublisherFactory = New SlidePublisherFactory(
            Function(presentation, slideRange) New SlidesReplacer(presentation, slideRange, requirementsSequence,
                                                                  AddressOf InnerEditAsync, cachedDeck,
                                                                  New LibraryV2.Insert.Slides.LinkedSlideTagger(cachedItem.StoredItem.Id)).WithStatsTracking(LorviLinActions.LibReplaceBySlides))

        Dim sourceSlideHelper = New SourceSlideHelper(NinjectHelpers.NinjectKernel.Get(Of ILocalCache))

        Dim replaceWindowFactory = New PublishWindowFactory(
            New LibraryV2.Publish.Thumbnail.ThumbnailProvider(New LibraryV2.Publish.Thumbnail.ThumbnailCreator(), sourceSlideHelper), sourceSlideHelper)

        ' The current selection is given both to the window and to its view model, so both start
        ' from the same slides.
        Dim selectedSlides = Engine.PowerPoint.Application.TryGetSelection.SaferSlideRange()

        Dim replaceSlidesWindow = replaceWindowFactory.GetReplaceWindow(cachedDeck, selectedSlides,
                                                                        New ViewModels.ParametersForReplaceViewModel(publisherFactory, linkedPublisherFactory, selectedSlides, New LibraryV2.Publish.LibraryIndividualSlideEnabling(), cachedDeck,
                                                                                                                     New PowerPoint.TOCV3.Objects.TitleSlide.TitleSlideService(), SlideLockerHelper.OfficeVersionAllowsLocking()))

        ' Blocks until the dialog closes, which is why a completed task can be returned right
        ' after.
        replaceSlidesWindow.SaferShowDialogWithOwner(Nothing)

        Log.Info("Success")

        Return LorviLin.Common.Extensions.TaskExtensions2.CompletedTask
    End Function

    ''' <summary>
    ''' Overridable hook used by ReplaceAsync, so a subclass can supply slides from somewhere other
    ''' than the active selection.
    ''' </summary>
    Protected Overridable Function GetSlidesToBeAdded(application As MsPowerPoint.Application) As MsPowerPoint.SlideRange
        Return ToolsPpt.GetActiveSlidesOrNothing(application)
    End Function

    ''' <summary>
    ''' Overridable hook paired with GetSlidesToBeAdded. The presentation returned here must be the
    ''' one the selected slides belong to, because GetSlideRange maps them by index.
    ''' </summary>
    Protected Overridable Function GetSourcePresentation(application As MsPowerPoint.Application) As MsPowerPoint.Presentation
        Return application.ActivePresentation
    End Function

    ''' <summary>
    ''' Maps slides from one presentation to the slides at the same SlideIndex in another. The
    ''' target must have the same slide order, for example a copy saved from the source: selected
    ''' slides 2 and 5 become Range({2, 5}) in the target.
    ''' </summary>
    Private Shared Function GetSlideRange(slides As MsPowerPoint.SlideRange, presentation As MsPowerPoint.Presentation) As MsPowerPoint.SlideRange

        Dim newSlideIndexes As New List(Of Integer)
        For Each slide As MsPowerPoint.Slide In slides
            newSlideIndexes.Add(slide.SlideIndex)
        Next

        Return presentation.Slides.Range(newSlideIndexes.ToArray)
    End Function

    ''' <summary>
    ''' Replaces a section in place. Take a section at index 3 that starts at slide 5 and has 4
    ''' slides: the new slides are pasted at slide 9, right after it, and a section with the same
    ''' title is added before slide 9, becoming index 4. Deleting section 3 with its slides then
    ''' moves the new section to index 3, starting at slide 5. That is why the original index is
    ''' returned.
    ''' </summary>
    Private Shared Function EditSectionAndReturnSectionIndex(presentation As MsPowerPoint.Presentation, slidesToBeAdded As MsPowerPoint.SlideRange, slidesToBeAddedCopy As MsPowerPoint.SlideRange, cachedItem As ICache(Of IStoredSlideDeck)) As Integer
        Dim sectionIndex = cachedItem.StoredItem.GetSectionIndex(presentation)

        With presentation.SectionProperties

            Dim slidesCountOfSection As Integer = .SlidesCount(sectionIndex)
            ' The sum is the index just past the section's last slide, not its first slide, so the
            ' paste lands directly after the old content.
            Dim firstSlideIndexOfSection = .FirstSlide(sectionIndex) + slidesCountOfSection
            Dim sectionTitle As String = .Name(sectionIndex)

            'Paste section
            Tools.KeepSourceFormattingCopier.CopyPasteSlidesKeepFormatting(slidesToBeAdded, presentation, firstSlideIndexOfSection, slidesToBeAddedCopy)
            ' The new section must be created before the old one is deleted. Otherwise the pasted
            ' slides would fall into the previous section, and the returned index would point at
            ' the wrong section.
            .AddBeforeSlide(firstSlideIndexOfSection, sectionTitle)

            'Delete target section
            .Delete(sectionIndex, True)
        End With

        Return sectionIndex

    End Function

    ''' <summary>
    ''' The item limit is checked once, before anything is added, against the count of items already
    ''' cached. It is not checked per slide.
    ''' </summary>
    Private Sub PerformAddChecks(cachedStorageUnit As ICachedStorageUnit, slidesToBeAdded As MsPowerPoint.SlideRange)
        Dim destinationFileInfo As IO.FileInfo = cachedStorageUnit.GetContentFile()

        PerformEditChecks(slidesToBeAdded, destinationFileInfo)

        If cachedStorageUnit.CachedItems.Count >= MaxNumberOfItems Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Excel.SheetLib.MaxNumberOfItemReached)
        End If
    End Sub

    ''' <summary>
    ''' Shared by the add and edit paths. The order is the template check, then the selection check,
    ''' then the check that the library file is not open in PowerPoint.
    ''' </summary>
    Private Sub PerformEditChecks(slidesToBeAdded As MsPowerPoint.SlideRange, destinationFileInfo As IO.FileInfo)
        CheckIfSourcePresentationNotLorviLinTemplate()

        If slidesToBeAdded Is Nothing Then
            Throw New ImpossibleActionMessageException(Messages.PowerPoint.SlideLib.SlideMustBeSelectedtoAdd)
        End If

        ThrowIfPresentationIsOpened(destinationFileInfo)
    End Sub

    ''' <summary>
    ''' Overridable so that a subclass can change or skip the template requirement for the source
    ''' presentation.
    ''' </summary>
    Protected Overridable Sub CheckIfSourcePresentationNotLorviLinTemplate()
        NinjectHelpers.NinjectKernel.Get(Of ITemplateChecker).ThrowIfActivePresentationNotLorviLinTemplate()
    End Sub

    ''' <summary>
    ''' Looking up an unopened file by full path throws inside the Presentations indexer. The
    ''' attribute keeps the debugger from treating that expected exception as user code, and the
    ''' empty Catch turns the exception into "not open".
    ''' </summary>
    <DebuggerNonUserCode()>
    Private Shared Sub ThrowIfPresentationIsOpened(fileInfo As IO.FileInfo)
        Dim alreadyOpenedWorkbook As MsPowerPoint.Presentation = Nothing
        Try
            alreadyOpenedWorkbook = Engine.PowerPoint.Application.Presentations(fileInfo.FullName)
        Catch
            'Do nothing :)
        End Try
        ' Only a successful lookup leaves a non-Nothing reference, and that means the library file
        ' is already open, so the operation is refused.
        If alreadyOpenedWorkbook Is Nothing = False Then
            Throw New ImpossibleActionMessageException(Messages.Instance.Excel.TemplateAlreadyOpened & fileInfo.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Returns at the first slide whose shapes contain an OLE link, so it does not scan every slide
    ''' once one link is found.
    ''' </summary>
    Private Shared Function SlidesContainOleLinkedObjects(slides As MsPowerPoint.SlideRange) As Boolean

        For Each slide In slides.ToList()

            If ToolsPpt.ShapesContainOleLink(slide.Shapes.ToList()) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns False only when the user cancels. With no links, or under Office 2010, it returns
    ''' True without asking; on 2010 the links are broken silently. Otherwise Yes breaks the links
    ''' and continues, and No keeps the links and continues. The slides passed in by both callers
    ''' belong to the source presentation, not to a temporary copy.
    ''' </summary>
    Private Shared Function BreakOleLinksAndContinue(slides As MsPowerPoint.SlideRange) As Boolean

        If Not SlidesContainOleLinkedObjects(slides) Then
            Return True
        End If

        If OfficeVersionHelper.GetMajorVersionNumber = Enums.OfficeVersions.v2010 Then
            BreakOleLinks(slides)
            Return True
        End If

        Dim answer = UserDialog.ShowMsgBox(Messages.PowerPoint.OleLinkFoundInSelection, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground, Messages.Instance.Common.TitleWarning)

        If answer = MsgBoxResult.Cancel Then
            Return False
        End If

        If answer = MsgBoxResult.Yes Then
            BreakOleLinks(slides)
        End If

        Return True
    End Function

    Private Shared Sub BreakOleLinks(slides As MsPowerPoint.SlideRange)
        For Each slide In slides.ToList()
            ToolsPpt.BreakOleLinks(slide.Shapes.ToList())
        Next
    End Sub

    ''' <summary>
    ''' Adds the active selection as a single deck, through AddWithPresentationAsync.
    ''' </summary>
    Public Overrides Async Function AddAsync(cachedStorageUnit As ICachedStorageUnit) As Task(Of IStoredItem)
        Dim activePresentation = Engine.PowerPoint.Application.ActivePresentation
        Dim slidesToBeAdded = ToolsPpt.GetActiveSlidesOrNothing(activePresentation.Application)

        Return Await AddWithPresentationAsync(cachedStorageUnit, activePresentation, slidesToBeAdded)
    End Function

    ''' <summary>
    ''' One section holds all selected slides. The second tuple value, the number of sub-items in
    ''' the new section, is recorded as the repeat count for LibAddSlides.
    ''' </summary>
    Public Async Function AddWithPresentationAsync(cachedStorageUnit As ICachedStorageUnit, presentation As MsPowerPoint.Presentation, slideRange As MsPowerPoint.SlideRange) As Task(Of IStoredItem)

        Dim addResult = Await AddSlidesAsync(cachedStorageUnit, AddressOf AddAsDeckAsync, New LibraryV2.Insert.Slides.SlideTagger(), presentation, slideRange)

        Stats.Tracking.StatsTracker.TrackRepeatedActions(LorviLinActions.LibAddSlides, addResult.Item2, Nothing)

        Return addResult.Item1
    End Function

    ''' <summary>
    ''' Each selected slide becomes its own library item. The stats count is the number of slides
    ''' added.
    ''' </summary>
    Public Async Function AddSlidesIndividuallyAsync(cachedStorageUnit As ICachedStorageUnit, presentation As MsPowerPoint.Presentation, slideRange As MsPowerPoint.SlideRange) As Task(Of IStoredItem)

        Dim addResult = Await AddSlidesAsync(cachedStorageUnit, AddressOf AddIndividuallyAsync, New LibraryV2.Insert.Slides.SlideTagger(), presentation, slideRange)

        Stats.Tracking.StatsTracker.TrackRepeatedActions(LorviLinActions.LibAddSlides, addResult.Item2, Nothing)

        Return addResult.Item1
    End Function

    ''' <summary>
    ''' Same as AddSlidesIndividuallyAsync, but tags the slides with LinkedSlideTagger and records
    ''' them under a different stats action.
    ''' </summary>
    Public Async Function AddLinkedSlidesIndividuallyAsync(cachedStorageUnit As ICachedStorageUnit, presentation As MsPowerPoint.Presentation, slideRange As MsPowerPoint.SlideRange) As Task(Of IStoredItem)

        Dim addResult = Await AddSlidesAsync(cachedStorageUnit, AddressOf AddIndividuallyAsync, New LibraryV2.Insert.Slides.LinkedSlideTagger(), presentation, slideRange)

        Stats.Tracking.StatsTracker.TrackRepeatedActions(LorviLinActions.AddLinkedSlideIndividually, addResult.Item2, Nothing)

        Return addResult.Item1
    End Function

    ''' <summary>
    ''' Single-deck add with linked tagging. Only one stats action is recorded, whatever the number
    ''' of slides.
    ''' </summary>
    Public Async Function AddAsLinkedDeckAsync(cachedStorageUnit As ICachedStorageUnit, presentation As MsPowerPoint.Presentation, slideRange As MsPowerPoint.SlideRange) As Task(Of IStoredItem)
        Dim addResult = Await AddSlidesAsync(cachedStorageUnit, AddressOf AddAsDeckAsync, New Insert.Slides.LinkedSlideTagger, presentation, slideRange)

        Stats.Tracking.StatsTracker.TrackSingleAction(LorviLinActions.AddLinkedSlideIndividually)

        Return addResult.Item1
    End Function

    ''' <summary>
    ''' When the user cancels the OLE prompt, or the cross-reference cleaning fails, the default
    ''' tuple (Nothing, 0) is returned. The public callers then return Nothing and track a repeat
    ''' count of 0.
    ''' </summary>
    Private Async Function AddSlidesAsync(cachedStorageUnit As ICachedStorageUnit, addSelectedItems As AddSelectedItemsAsync, slideTagger As LibraryV2.Insert.Slides.ISlideTagger,
            presentation As MsPowerPoint.Presentation, slidesToAddFromSource As MsPowerPoint.SlideRange) As Task(Of (IStoredItem, Integer))

        Log.Info("Started")

        ' Indexes are recorded first because the later steps work on a copy of the presentation,
        ' where slide objects from the source cannot be used but the same indexes still apply.
        Dim indexesOfSlidesToAdd = slidesToAddFromSource.ToList().Select(Function(slide) slide.SlideIndex).ToArray()

        PerformAddChecks(cachedStorageUnit, slidesToAddFromSource)

        If BreakOleLinksAndContinue(slidesToAddFromSource) = False Then Return Nothing

        Dim addResult = Await AddSlidesAsync(addSelectedItems, presentation, indexesOfSlidesToAdd, cachedStorageUnit, slideTagger)

        Log.Info("Success")

        Return addResult

    End Function

    ''' <summary>
    ''' All cleanup happens on a temporary OpenXML copy of the source, so agenda reminders,
    ''' subsection markers and cross-references in the user's own presentation are left as they are.
    ''' </summary>
    Private Async Function AddSlidesAsync(addSelectedItems As AddSelectedItemsAsync, activePresentation As MsPowerPoint.Presentation, indexesOfSlidesToAdd As Integer(), cachedStorageUnit As ICachedStorageUnit, slideTagger As LibraryV2.Insert.Slides.ISlideTagger) As Task(Of (IStoredItem, Integer))
        Using sourcePresentationCopy = Tools.TemporaryDocument.TemporaryPresentation.FromCopyOf(activePresentation, MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
            Dim targetPresentation = sourcePresentationCopy.Presentation

            targetPresentation.DeleteAllAgendaReminders()

            Dim newSlidesToBeAdded = targetPresentation.Slides.Range(indexesOfSlidesToAdd)

            _subsectionMarkersRemover.RemoveFromSlidesIfNeeded(newSlidesToBeAdded)

            ' A False result stops the add before anything is pasted into the library copy or
            ' published.
            If Not CrossReferenceCleaner.Clean(sourcePresentationCopy.Presentation, indexesOfSlidesToAdd) Then
                Return Nothing
            End If

            Dim copyOfSlideRangeToAdd = GetCopyOfSlideRangeToAdd(indexesOfSlidesToAdd, sourcePresentationCopy)

            ' Awaited inside the Using block, so the temporary source copy stays open until the
            ' delegate has finished pasting from it.
            Return Await addSelectedItems(activePresentation, sourcePresentationCopy.Presentation, indexesOfSlidesToAdd, copyOfSlideRangeToAdd, cachedStorageUnit, slideTagger)

        End Using
    End Function

    ''' <summary>
    ''' For each slide in the copied range, builds a one-slide range and appends it as its own
    ''' section to a temporary copy of the content file. Each section is extracted right away into a
    ''' stored item, because each paste adds one new section at the end. With 3 selected slides, 3
    ''' sections and 3 stored items are added, and one publish sends them all.
    ''' </summary>
    Private Async Function AddIndividuallyAsync(activePresentation As MsPowerPoint.Presentation, sourcePresentationCopy As MsPowerPoint.Presentation, indexesOfSlidesToAdd As Integer(), copyOfSlideRangeToAdd As MsPowerPoint.SlideRange,
            cachedStorageUnit As ICachedStorageUnit, tagger As LibraryV2.Insert.Slides.ISlideTagger) As Task(Of (IStoredItem, Integer))

        Dim localContentFile As IO.FileInfo = cachedStorageUnit.GetContentFile
        Dim extractor = SlideDecksExtractorFactory.Build(tagger, False)
        Using temporaryPresentation = Tools.TemporaryDocument.TemporaryPresentation.FromCopyOf(localContentFile)
            ' The list starts from the items already stored, so publishing sends the full item
            ' list rather than only the new items.
            Dim storedItems As List(Of IStoredItem) = cachedStorageUnit.GetStoredItems()

            With sourcePresentationCopy.Slides
                For Each slide As MsPowerPoint.Slide In copyOfSlideRangeToAdd
                    Dim slideSelection = .Range(slide.SlideIndex)
                    ' Both ranges come from the same source copy, so the slide is both the one
                    ' pasted and the one given to the copier as its copy.
                    Dim slideInSelectionRange = GetSlideRange(slideSelection, sourcePresentationCopy)
                    Dim indexOfNewSection = AddSectionAndReturnIndex(temporaryPresentation.Presentation, slideSelection, slideInSelectionRange)

                    Dim storedSlideDeck = extractor.ExtractSection(temporaryPresentation.Presentation, indexOfNewSection)
                    storedItems.Add(storedSlideDeck)
                Next

                Await Publisher.PublishAsync(New Publish.Documents.PowerPointContent(temporaryPresentation.Presentation), storedItems, Nothing)

                ' The stats helper receives every slide of the source copy, because the enclosing
                ' With targets sourcePresentationCopy.Slides rather than only the copied range.
                LibraryV2.Helpers.SlidesDynamicLibraryItemsHelper.SendStatsCountingDynamicLibraryItems(.ToList, LorviLinActions.AddSlideAsNewItem)
            End With

            ' The last stored item is the one made from the final slide, and the count is the
            ' number of slides processed.
            Return New ValueTuple(Of IStoredItem, Integer)(storedItems.Last, copyOfSlideRangeToAdd.Count)
        End Using
    End Function

    Private Async Function AddAsDeckAsync(activePresentation As MsPowerPoint.Presentation, sourcePresentationCopy As MsPowerPoint.Presentation, indexesOfSlidesToAdd As Integer(), copyOfSlideRangeToAdd As MsPowerPoint.SlideRange,
            cachedStorageUnit As ICachedStorageUnit, tagger As LibraryV2.Insert.Slides.ISlideTagger) As Task(Of (IStoredItem, Integer))

        Dim section = Await AddItemAsDeckAsync(sourcePresentationCopy, copyOfSlideRangeToAdd, cachedStorageUnit, tagger)

        Return New ValueTuple(Of IStoredItem, Integer)(section, section.SubItems.Count)
    End Function

    ''' <summary>
    ''' Pastes the whole copied range as one new section at the end of a temporary copy of the
    ''' content file. It extracts that section, appends the section to the stored item list and
    ''' publishes everything.
    ''' </summary>
    Private Async Function AddItemAsDeckAsync(copyOfSourcePresentation As MsPowerPoint.Presentation, copyOfSlideRangeToAdd As MsPowerPoint.SlideRange, cachedStorageUnit As ICachedStorageUnit,
                                                 slideTagger As LibraryV2.Insert.Slides.ISlideTagger) As Task(Of IStoredSlideDeck)

        Dim newSectionStoredItem As IStoredSlideDeck
        Dim localContentFile As IO.FileInfo = cachedStorageUnit.GetContentFile
        Dim extractor = SlideDecksExtractorFactory.Build(slideTagger, False)

        Using temporaryPresentation = Tools.TemporaryDocument.TemporaryPresentation.FromCopyOf(localContentFile)
            Dim slideSelection = GetSlideRange(copyOfSlideRangeToAdd, copyOfSourcePresentation)
            Dim indexOfNewSection = AddSectionAndReturnIndex(temporaryPresentation.Presentation, copyOfSlideRangeToAdd, slideSelection)
            newSectionStoredItem = extractor.ExtractSection(temporaryPresentation.Presentation, indexOfNewSection)

            Dim storedItems As List(Of IStoredItem) = cachedStorageUnit.GetStoredItems()
            storedItems.Add(newSectionStoredItem)
            Await Publisher.PublishAsync(New Publish.Documents.PowerPointContent(temporaryPresentation.Presentation), storedItems, Nothing)

            LibraryV2.Helpers.SlidesDynamicLibraryItemsHelper.SendStatsCountingDynamicLibraryItems(slideSelection.ToList(), LorviLinActions.AddSlideAsNewItem)

            Return newSectionStoredItem
        End Using
    End Function

    ''' <summary>
    ''' Direct replace of a cached deck by the current selection. The template check here runs on
    ''' the active presentation. Linked decks keep a LinkedSlideTagger bound to their Id, and
    ''' notifyWhenOutdated is passed as True to the extractor.
    ''' </summary>
    Public Overrides Async Function ReplaceAsync(cachedItem As ICache(Of IStoredSlideDeck)) As Task

        Log.Info("Started")

        Dim application = Engine.PowerPoint.Application
        Dim activePresentation = application.ActivePresentation

        Dim checker = New TemplateChecker()
        checker.ThrowIfPresentationNotLorviLinTemplate(activePresentation)

        Dim slidesToBeAdded = GetSlidesToBeAdded(application)

        Dim slideTagger = If(cachedItem.StoredItem.IsLinkedDeck, New LibraryV2.Insert.Slides.LinkedSlideTagger(cachedItem.StoredItem.Id), New LibraryV2.Insert.Slides.SlideTagger())

        Await InnerEditAsync(GetSourcePresentation(application), slidesToBeAdded, cachedItem, slideTagger, True)

        Log.Info("Success")
    End Function

    ''' <summary>
    ''' Shared by ReplaceAsync and by the SlidesReplacer callbacks from the replace window. Checks
    ''' and OLE handling run before any copy is made, and returning Nothing means the user cancelled
    ''' at the OLE prompt.
    ''' </summary>
    Private Async Function InnerEditAsync(sourcePresentation As MsPowerPoint.Presentation, slidesToBeAdded As MsPowerPoint.SlideRange,
                                 cachedItem As ICache(Of IStoredSlideDeck), slideTagger As LibraryV2.Insert.Slides.ISlideTagger, notifyWhenOutdated As Boolean) As Task(Of LibraryV2.Storage.DistantUnits.IDistantStorageUnit)
        Dim destinationFileInfo = cachedItem.CachedStorageUnit.GetContentFile
        PerformEditChecks(slidesToBeAdded, destinationFileInfo)

        If BreakOleLinksAndContinue(slidesToBeAdded) = False Then Return Nothing

        ' Ties the selected slides to the given source presentation by index, so that later
        ' mapping into that presentation's copies lines up.
        slidesToBeAdded = GetSlideRange(slidesToBeAdded, sourcePresentation)

        Dim extractor = SlideDecksExtractorFactory.Build(slideTagger, notifyWhenOutdated)

        Return Await EditItemAsync(sourcePresentation, slidesToBeAdded, cachedItem, destinationFileInfo, extractor)
    End Function

    ''' <summary>
    ''' Makes two temporary copies of the source and one copy of the library file. The first source
    ''' copy is cleaned and supplies the pasted slides, while the second provides the matching range
    ''' given to the copier as the copy argument. Only the library copy receives the edit and is
    ''' published.
    ''' </summary>
    Private Async Function EditItemAsync(presentation As MsPowerPoint.Presentation, slidesToBeAdded As MsPowerPoint.SlideRange,
                                   cachedItem As ICache(Of IStoredSlideDeck), destinationFileInfo As IO.FileInfo, extractor As SlideDecksExtractor) As Task(Of LibraryV2.Storage.DistantUnits.IDistantStorageUnit)
        Using sourcePresentationCopy = Tools.TemporaryDocument.TemporaryPresentation.FromCopyOf(presentation, MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
            Using slideRangeOfSlideToReplacePresentation = Tools.TemporaryDocument.TemporaryPresentation.FromCopyOf(presentation, MsPowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
                Using destinationPresentation = Tools.TemporaryDocument.TemporaryPresentation.FromCopyOf(destinationFileInfo)
                    sourcePresentationCopy.Presentation.DeleteAllAgendaReminders()

                    Dim slideRangeSlideToReplace = GetSlideRange(slidesToBeAdded, slideRangeOfSlideToReplacePresentation.Presentation)
                    Dim slideRangeSlideToBeAdded = GetSlideRange(slidesToBeAdded, sourcePresentationCopy.Presentation)
                    Dim sectionIndex As Integer

                    _subsectionMarkersRemover.RemoveFromSlidesIfNeeded(slideRangeSlideToBeAdded)

                    sectionIndex = EditSectionAndReturnSectionIndex(destinationPresentation.Presentation, slideRangeSlideToBeAdded, slideRangeSlideToReplace, cachedItem)

                    Dim newItem = extractor.ExtractSection(destinationPresentation.Presentation, sectionIndex)
                    Dim oldItem = cachedItem.StoredItem
                    ' Keeping the old Id and Tags makes the rebuilt section the same library item,
                    ' not a new one.
                    newItem.Id = oldItem.Id
                    newItem.Tags = oldItem.Tags

                    Dim storedItems As List(Of IStoredItem) = cachedItem.CachedStorageUnit.GetStoredItems()
                    ' The old entry is removed and the new one appended, so the replaced item
                    ' moves to the end of the stored list.
                    storedItems.Remove(oldItem)
                    storedItems.Add(newItem)

                    ' The publish result is passed back to InnerEditAsync's caller as the storage
                    ' unit holding the edited item.
                    Return Await Publisher.PublishAsync(New Publish.Documents.PowerPointContent(destinationPresentation.Presentation), storedItems, Nothing)
                End Using
            End Using
        End Using
    End Function

End Class

End Namespace
