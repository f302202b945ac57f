' Publishes the slides selected in the active presentation as a suggestion for an existing stored
' deck. The file uses the .pptsugglib extension, and its name is built from the deck id, the
' Windows user name and a UTC timestamp. Instances come only from FromSelectedSlides, which reads
' the active presentation and its current selection. The SlidesPublisher hooks are specialised:
' the source copy is grouped into one section, only the first extracted deck is kept and tagged
' with the deck id and message, and statistics count slides as InsertSection actions. PublishAsync
' wraps the base publish and shows a confirmation toaster once it completes.
Imports LorviLin.Engine.LibraryV2.[Delete].ShapesWrappers
Imports LorviLin.Engine.LibraryV2.Edit.GrolorviLinDeck
Imports LorviLin.Engine.LibraryV2.Extensions.SlideDeck
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Shape
Imports LorviLin.Engine.LibraryV2.Publish.PowerPointPublisher.SlideDeck
Imports LorviLin.Engine.LibraryV2.Slides
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.SlideDeck
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Common.Language
Imports LorviLin.Common.Helpers
Imports LorviLin.Common.Loggers
Imports LorviLin.Configuration
Imports LorviLin.Engine.Infrastructure
Imports LorviLin.Engine.Tools
Imports LorviLin.Engine.Tools.UI.WPF.Toasters
Imports LorviLin.Engine.Tools.UI.WPF.Toasters.ViewModels
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Publish.PowerPointPublisher
    Friend Class PowerPointSuggestionPublisher
        Inherits SlidesPublisher

        ''' <summary>
        ''' Id of the stored deck the suggestion targets; it is attached to the extracted deck in
        ''' GetExtractedSlideDecks.
        ''' </summary>
        Private ReadOnly _storedItemId As String
        Private ReadOnly _message As String
        Public Const ArchiveExtension As String = ".pptsugglib"
        ''' <summary>
        ''' The month is unpadded and the time goes down to milliseconds, so two submissions by the
        ''' same user for the same deck get distinct names.
        ''' </summary>
        Private Const DateFormatInFileName = "yyyy-M-dd--HH-mm-ss-fff"
        Private ReadOnly _toasterDisplayer As IToasterDisplayer

        ''' <summary>
        ''' Private, so callers must go through FromSelectedSlides, which fills the file name and
        ''' selection.
        ''' </summary>
        Private Sub New(fileNameWithoutExtension As String, presentation As MsPowerPoint.Presentation,
                        range As MsPowerPoint.SlideRange, publishDirectoryPath As StructuredPath, storedItemId As String,
                        slideTagger As ISlideTagger, subsectionMarkersRemover As ISubsectionMarkersRemover,
                        message As String, toasterDisplayer As IToasterDisplayer)
            ' Passing ArchiveExtension makes the base publisher write the .pptsugglib extension
            ' instead of its default.
            MyBase.New(fileNameWithoutExtension, presentation, range, publishDirectoryPath, slideTagger,
                       subsectionMarkersRemover, ArchiveExtension)
            _storedItemId = storedItemId
            _message = message
            _toasterDisplayer = toasterDisplayer
        End Sub

        Public Shared Function FromSelectedSlides(publishDirectoryPath As StructuredPath,
                                                  storedItem As IStoredSlideDeck, slideTagger As ISlideTagger,
                                                  subsectionMarkersRemover As ISubsectionMarkersRemover, message As String, toasterDisplayer As IToasterDisplayer) _
            As PowerPointSuggestionPublisher
            Dim app = Engine.PowerPoint.Application
            Dim presentation = app.ActivePresentation
            ' The selection is handed to the base publisher as is, with no check here.
            Dim range = ToolsPpt.GetActiveSlidesOrNothing(app)
            ' Underscore-joined id, user name and UTC time, in that order.
            Dim fileName = $"{storedItem.Id}_{Environment.UserName}_{DateTime.UtcNow.ToString(DateFormatInFileName)}"
            Return New PowerPointSuggestionPublisher(fileName, presentation, range, publishDirectoryPath, storedItem.Id,
                                                     slideTagger, subsectionMarkersRemover, message, toasterDisplayer)
        End Function

        Protected Overrides Function GetExtractedSlideDecks(presentation As MsPowerPoint.Presentation,
                                                            slideRange As MsPowerPoint.SlideRange) _
            As List(Of ExtractedSlideDeck)
            Dim extractedSlideDecks = MyBase.GetExtractedSlideDecks(presentation, slideRange)
            ' First throws InvalidOperationException if the base returns no decks, and any decks
            ' after the first are dropped.
            Dim firstExtractedSlideDeck = extractedSlideDecks.First().ToExtractedSuggestionSlideDeck(_storedItemId, _message)
            Return New List(Of ExtractedSlideDeck) From {
                firstExtractedSlideDeck
            }
        End Function

        Protected Overrides Sub FireStatistic(numberOfSlides As Integer)
            ' Suggestions are counted as InsertSection actions, repeated once per slide.
            StatsTracker.TrackRepeatedActions(LorviLinActions.InsertSection, numberOfSlides, Nothing)
        End Sub

        ''' <summary>
        ''' Overloads hides the base method rather than overriding it, so the toaster appears only
        ''' when called through this type. It shows only after the base publish finishes without
        ''' throwing.
        ''' </summary>
        Public Overloads Async Function PublishAsync() As Task(Of IDistantStorageUnit)
            Dim generatedStorageUnit = Await MyBase.PublishAsync
            _toasterDisplayer.Display(New ToasterViewModel(Messages.LibraryV2.UI.SuggestionHasBeenSubmitted, ""), Nothing)
            Return generatedStorageUnit
        End Function

        Protected Overrides Async Function AddSectionsAndPublishAsync(slideRange As MsPowerPoint.SlideRange,
                                                                      sourceCopy As MsPowerPoint.Presentation) As Task(Of IDistantStorageUnit)
            ' Putting every slide of the copy into one section matches GetExtractedSlideDecks,
            ' which keeps only the first deck.
            SectionsController.GroupAllSlidesInOneSection(sourceCopy)
            Return Await PublishSlideRangeAsync(sourceCopy, slideRange)
        End Function
    End Class
End Namespace
