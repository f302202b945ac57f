' Publishes a slide selection from the active presentation as a single deck. It groups every slide
' of the working copy into one section, then publishes through the shared SlidesPublisher step
' with the selected range.
Imports System.Threading.Tasks
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.Tools
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend Class SlideDeckPublisher
        Inherits SlidesPublisher

        Public Sub New(presentation As Presentation, range As SlideRange, publishDirectoryPath As StructuredPath, slideTagger As ISlideTagger, subsectionMarkersRemover As ISubsectionMarkersRemover)
            MyBase.New(presentation, range, publishDirectoryPath, slideTagger, subsectionMarkersRemover)
        End Sub

        Public Shared Function FromSelectedSlides(publishDirectoryPath As StructuredPath, slideTagger As ISlideTagger, subsectionMarkersRemover As ISubsectionMarkersRemover) As SlideDeckPublisher
            Dim app = Engine.PowerPoint.Application
            Dim presentation = app.ActivePresentation()
            ' The selection is read from the presentation's own application object; the caller
            ' supplies the slide tagger.
            Dim range As SlideRange = ToolsPpt.GetActiveSlidesOrNothing(presentation.Application)

            Return New SlideDeckPublisher(presentation, range, publishDirectoryPath, slideTagger, subsectionMarkersRemover)
        End Function

        Protected Overrides Async Function AddSectionsAndPublishAsync(slideRange As SlideRange, sourceCopy As Presentation) As Task(Of IDistantStorageUnit)
            SectionsController.GroupAllSlidesInOneSection(sourceCopy)
            ' Unlike IndividualSlidesPublisher, which passes Nothing, this passes the selected
            ' range on to the publishing step.
            Return Await PublishSlideRangeAsync(sourceCopy, slideRange)
        End Function
    End Class
End Namespace
