' Records a library slide by its PowerPoint slide ID together with a lock flag and optional
' linked-slide information, and finds the slide again in a presentation by that ID. Unlike the
' other stored items it has no insertion tracking action of its own.
Imports Microsoft.Office.Interop.PowerPoint
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Insert.Slides
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.PowerPoint.Slide
<SerializedInAttribute("StoredContentDeserializer", Method.Factory, "Library cache")>
Friend Class StoredSlide
    Inherits StoredItem
    Implements IStoredSlide

    Public Sub New()
    End Sub

    Public Sub New(slideID As Integer, isLocked As Boolean, id As String, name As String, text As String, lastEditor As String, lastModificationDate As Date, thumbnailFileNameWithoutExtension As String, thumbnail As Byte(), tags As StoredContent.Tags)
        MyBase.New(id, name, text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
        Me.SlideID = slideID
        Me.IsLocked = isLocked
    End Sub

    Public Function GetSlide(presentation As Presentation) As Microsoft.Office.Interop.PowerPoint.Slide Implements IStoredSlide.GetSlide
        With presentation.Slides
            ' Looks the slide up by its ID rather than its position, so the slide is still found
            ' after it has been moved.
            Return .FindBySlideID(SlideID)
        End With
    End Function

    Public Property SlideID As Integer Implements IStoredSlide.SlideID
    ''' <summary>
    ''' Not set by either constructor, so it stays Nothing unless assigned;
    ''' StoredSlideDeck.IsLinkedDeck treats any non-Nothing value as a linked slide.
    ''' </summary>
    Public Property LinkedSlideInformation As LibrarySlideInfo Implements IStoredSlide.LinkedSlideInformation
    Public Property IsLocked As Boolean Implements IStoredSlide.IsLocked

    Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
        Get
            ' Reading this for a single slide always throws NotSupportedException; StoredSlideDeck
            ' returns LibSlideInserted for decks.
            Throw New NotSupportedException()
        End Get
    End Property
End Class
End Namespace
