' Publishes a selected range of slides from a PowerPoint presentation as a storage unit.
' PublishAsync checks the presentation against the template and records the original slide
' indices. It then works on a temporary OpenXML copy, where it deletes agenda reminders, removes
' the slides outside the range, strips subsection markers and cleans cross references. Subclasses
' add sections through AddSectionsAndPublishAsync and can use PublishSlideRangeAsync, which
' extracts slide decks, sends statistics and hands the decks to the base publisher. The
' presentation, range, tagger and marker remover given to the constructor are the inputs for every
' publish call.
Imports System.Threading.Tasks
Imports LorviLin.Common.Exceptions
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Helpers
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Metadata
Imports LorviLin.Engine.LibraryV2.Publish.Documents
Imports LorviLin.Engine.LibraryV2.Publish.Publisher
Imports LorviLin.Engine.LibraryV2.Publish.Shape
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.TemporaryDocument
Imports MsoPptPublisher = LorviLin.Common.Language.Messages.LibraryV2.Publish

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend MustInherit Class SlidesPublisher
        Inherits PowerPointPublisher
        Implements IPublisherWithParameters

        Private ReadOnly _subsectionMarkersRemover As ISubsectionMarkersRemover
        Private ReadOnly _presentationToPublish As Microsoft.Office.Interop.PowerPoint.Presentation

        Private ReadOnly _rangeToPublish As Microsoft.Office.Interop.PowerPoint.SlideRange

        Private ReadOnly _slideTagger As ISlideTagger

        ''' <summary>
        ''' Read each time a slide deck extractor is built, so it must be set before PublishAsync to
        ''' affect extraction.
        ''' </summary>
        Public Property NotifyWhenOutdated As Boolean = False Implements IPublisherWithParameters.NotifyWhenOutdated

        Public Sub New(presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                       range As Microsoft.Office.Interop.PowerPoint.SlideRange, publishDirectoryPath As StructuredPath,
                       slideTagger As ISlideTagger, subsectionMarkersRemover As ISubsectionMarkersRemover)
            ' The file name comes from the presentation name without its extension, so "Deck.pptx"
            ' gives "Deck", and the extension is always ".pptlib".
            Me.New(GetPresentationName(presentation), presentation, range, publishDirectoryPath, slideTagger, subsectionMarkersRemover, ".pptlib")
        End Sub

        Public Sub New(fileNameWithoutExtension As String, presentation As Microsoft.Office.Interop.PowerPoint.Presentation, range As Microsoft.Office.Interop.PowerPoint.SlideRange, publishDirectoryPath As StructuredPath,
                       slideTagger As ISlideTagger, subsectionMarkersRemover As ISubsectionMarkersRemover, fileExtension As String)
            MyBase.New(fileNameWithoutExtension, fileExtension, publishDirectoryPath)

            _rangeToPublish = range
            _slideTagger = slideTagger
            _presentationToPublish = presentation
            _subsectionMarkersRemover = subsectionMarkersRemover
        End Sub

        Private Shared Function GetPresentationName(presentation As Microsoft.Office.Interop.PowerPoint.Presentation) As String
            Return IO.Path.GetFileNameWithoutExtension(presentation.Name)
        End Function

        ''' <summary>
        ''' Returns the position of each slide of the range in its presentation, in range order; a
        ''' range holding the second and fifth slides gives [2, 5].
        ''' </summary>
        Private Shared Function GetSlideIndices(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As List(Of Integer)
            Dim slidesToClone As List(Of Microsoft.Office.Interop.PowerPoint.Slide) = slideRange.ToList
            Return slidesToClone.Select(Function(slide) slide.SlideIndex).ToList
        End Function

        Protected Overridable Function GetExtractedSlideDecks(presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                                              slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As List(Of ExtractedSlideDeck)
            ' A new extractor is built on every call so that it picks up the current
            ' NotifyWhenOutdated value.
            Dim slideDecksExtractor = SlideDecksExtractorFactory.Build(_slideTagger, NotifyWhenOutdated)
            Dim slideDeckInstanciationResults = slideDecksExtractor.Extract(presentation, slideRange)
            Return slideDeckInstanciationResults
        End Function

        Protected Overridable Sub FireStatistic(numberOfSlides As Integer)
            Stats.Tracking.StatsTracker.TrackRepeatedActions(Stats.Tracking.LorviLinActions.LibSlidePublished, numberOfSlides, Nothing)
        End Sub

        ''' <summary>
        ''' Exposes the base class check through the interface without changing its behaviour.
        ''' </summary>
        Public Function IsOverrideUnNecessaryOrAuthorizedByUser() As Boolean Implements IPublisherWithParameters.IsOverrideUnNecessaryOrAuthorizedByUser
            Return MyBase.IsOverrideUnNecessaryOrAuthorizedByUser()
        End Function

        Public Sub SetStorageUnitName(name As String) Implements IPublisherWithParameters.SetStorageUnitName

            StorageUnitName = name

        End Sub

        Public Overloads Async Function PublishAsync() As Task(Of IDistantStorageUnit) Implements IPublisherWithParameters.PublishAsync
            Return Await PublishSelectedSlides(_presentationToPublish, _rangeToPublish)
        End Function

        Private Async Function PublishSelectedSlides(presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                                     slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Task(Of IDistantStorageUnit)
            NinjectHelpers.NinjectKernel.Get(Of ITemplateChecker)().ThrowIfPresentationNotLorviLinTemplate(presentation)
            ' Indices are taken from the original presentation before copying, because the range
            ' refers to the original and not to the copy.
            Dim inPresentationIndicesOfSlidesToPublish = GetSlideIndices(slideRange)

            ' The original presentation is never edited. The copy is disposed only when the Using
            ' block ends, which is after the awaited publish has completed, so subclasses can work
            ' on it throughout.
            Using sandbox = TemporaryPresentation.FromCopyOf(presentation, Microsoft.Office.Interop.PowerPoint.PpSaveAsFileType.ppSaveAsOpenXMLPresentation)
                Dim publishedPresentation = sandbox.Presentation
                publishedPresentation.DeleteAllAgendaReminders
                ' Slides are removed before markers are stripped, so the marker remover sees only
                ' the slides that will be published.
                RemoveAllSlidesExcept(inPresentationIndicesOfSlidesToPublish, publishedPresentation)
                _subsectionMarkersRemover.RemoveFromSlidesIfNeeded(publishedPresentation.Slides.Range)

                ' When cleaning fails, the method returns Nothing without publishing, and
                ' PublishAsync passes that Nothing to its caller.
                If Not CrossReferenceCleaner.Clean(publishedPresentation) Then
                    Return Nothing
                End If

                ' The range still points at the original presentation, while the cleaned copy is
                ' passed as the source to publish.
                Return Await AddSectionsAndPublishAsync(slideRange, publishedPresentation)
            End Using
        End Function

        Protected MustOverride Function AddSectionsAndPublishAsync(slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange, sourceCopy As Microsoft.Office.Interop.PowerPoint.Presentation) As Task(Of IDistantStorageUnit)

        Protected Async Function PublishSlideRangeAsync(presentation As Microsoft.Office.Interop.PowerPoint.Presentation,
                                                        slideRange As Microsoft.Office.Interop.PowerPoint.SlideRange) As Task(Of IDistantStorageUnit)
            Dim allSlides = presentation.Slides
            ' An empty presentation is refused with a user-facing message before any extraction or
            ' statistics.
            If allSlides.Count = 0 Then Throw New ImpossibleActionMessageException(MsoPptPublisher.NoPublishableSlides)

            Dim extractedSlideDecks = GetExtractedSlideDecks(presentation, slideRange)
            Dim slideDecks = extractedSlideDecks.Select(Function(extractedSlideDeck) extractedSlideDeck.StoredItem).ToList()
            ' The sub items of every extracted deck are totalled, so decks of 3 and 4 items report
            ' 7 to FireStatistic.
            Dim numberOfSlides = slideDecks.
                        SelectMany(Function(slideDeck) slideDeck.SubItems).
                        Count
            FireStatistic(numberOfSlides)

            ' Dynamic library items are counted over every slide of the given presentation, not
            ' only the slides in the range.
            SlidesDynamicLibraryItemsHelper.SendStatsCountingDynamicLibraryItems(
                allSlides.ToList(),
                Stats.Tracking.LorviLinActions.DynamicContentCalledWhenPublishing)

            ' The decks are copied into a new list typed as IStoredItem, which is the type the
            ' base publisher accepts.
            Dim distantStorageUnit = Await PublishAsync(New PowerPointContent(presentation), New List(Of IStoredItem)(slideDecks), Nothing)
            Return distantStorageUnit
        End Function

    End Class

End Namespace
