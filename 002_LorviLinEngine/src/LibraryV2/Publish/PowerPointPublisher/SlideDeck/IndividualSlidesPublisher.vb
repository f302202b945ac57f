' Publishes a slide selection from the active presentation so that every slide becomes its own
' unit. It gives each slide of the working copy its own section before handing off to the shared
' SlidesPublisher publishing step.
Imports System.Threading.Tasks
Imports LorviLin.Common.Helpers
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.DistantUnits
Imports LorviLin.Engine.LibraryV2.SubsectionMarkers
Imports LorviLin.Engine.Tools
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Publish.PowerPointPublisher.SlideDeck
    Friend Class IndividualSlidesPublisher
        Inherits SlidesPublisher

        Public Sub New(presentation As Presentation, range As SlideRange, publishDirectoryPath As StructuredPath, slideTagger As ISlideTagger, subsectionMarkersRemover As ISubsectionMarkersRemover)
            MyBase.New(presentation, range, publishDirectoryPath, slideTagger, subsectionMarkersRemover)
        End Sub

        Public Shared Function FromSelectedSlides(publishDirectoryPath As StructuredPath, subsectionMarkersRemover As ISubsectionMarkersRemover) As IndividualSlidesPublisher
            Dim app = Engine.PowerPoint.Application
            Dim presentation = app.ActivePresentation()
            ' The slide tagger is created here, whereas SlideDeckPublisher.FromSelectedSlides
            ' takes one from its caller.
            Dim range = ToolsPpt.GetActiveSlidesOrNothing(app)

            Return New IndividualSlidesPublisher(presentation, range, publishDirectoryPath, New SlideTagger, subsectionMarkersRemover)
        End Function

        Protected Overrides Async Function AddSectionsAndPublishAsync(slideRange As SlideRange, sourceCopy As Presentation) As Task(Of IDistantStorageUnit)
            SectionsController.CreateOneSectionPerSlide(sourceCopy)
            ' Passes Nothing as the range, whereas SlideDeckPublisher passes the selected range
            ' after grouping every slide into one section.
            Return Await PublishSlideRangeAsync(sourceCopy, Nothing)
        End Function
    End Class
End Namespace
