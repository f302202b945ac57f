Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.Tools.Extensions
Imports LorviLin.Engine.Tools.Extensions.PptSlideExtensions

Namespace LibraryV2.Storage.PowerPoint.SlideDeck
    ''' <summary>
    ''' Builds the stored deck of a section being published: one stored slide per slide, named by
    ''' its title, with its text for the search, its thumbnail, its lock and the library link it
    ''' already carries; edited by the current Windows user, now (UTC).
    ''' </summary>
    Friend Class StoredSlideDeckFactory
        Private ReadOnly _thumbnailCreator As IThumbnailCreator

        Public Sub New(thumbnailCreator As IThumbnailCreator)
            _thumbnailCreator = thumbnailCreator
        End Sub

        Public Function GetThumbnails(slides As List(Of MsPowerPoint.Slide)) As List(Of Byte())
            Return _thumbnailCreator.CreateThumbnails(slides)
        End Function

        Public Shared Function Build(slides As List(Of MsPowerPoint.Slide), thumbnails As List(Of Byte()), sectionId As String, sectionName As String,
                                     slideTagger As ISlideTagger, notifyWhenOutdated As Boolean) As IStoredSlideDeck
            Dim lastEditor = Environment.UserName
            Dim lastModificationDate = Date.Now.ToUniversalTime()
            Dim storedSlides = slides.Select(Function(slide, index) BuildSlide(slide, thumbnails(index), slideTagger, lastEditor, lastModificationDate)).ToList()
            Return New StoredSlideDeck(storedSlides, sectionId, Guid.NewGuid.ToString(), sectionName, lastEditor, lastModificationDate, New Tags(), notifyWhenOutdated)
        End Function

        Private Shared Function BuildSlide(slide As MsPowerPoint.Slide, thumbnail As Byte(), slideTagger As ISlideTagger, lastEditor As String, lastModificationDate As Date) As IStoredSlide
            Return New StoredSlide(slide.SlideID, slide.IsLocked(), Guid.NewGuid.ToString(), GetSlideTitle(slide), GetSlideText(slide), lastEditor, lastModificationDate,
                                   Guid.NewGuid.ToString(), thumbnail, New Tags()) With {.LinkedSlideInformation = slideTagger.GetLinkedSlideInformation(slide)}
        End Function

        ''' <summary>
        ''' The text of the title placeholder; empty when the slide has none.
        ''' </summary>
        Public Shared Function GetSlideTitle(slide As MsPowerPoint.Slide) As String
            If slide.Shapes.HasTitle <> Microsoft.Office.Core.MsoTriState.msoTrue Then Return String.Empty
            Return slide.Shapes.Title.TextFrame.TextRange.Text.Trim()
        End Function

        Private Shared Function GetSlideText(slide As MsPowerPoint.Slide) As String
            Return String.Join(" ", slide.Shapes.Cast(Of MsPowerPoint.Shape)().
                               Where(Function(shape) shape.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue).
                               Select(Function(shape) shape.TextFrame.TextRange.Text))
        End Function
    End Class
End Namespace
