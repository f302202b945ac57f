' A deck of stored slides, marked for JSON in the library cache and tied to a section id.
' GetSectionIndex resolves that section within a presentation. The Boolean queries classify the
' deck as linked, single-slide or locked, alongside an outdated-notification flag and a source
' flag.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports Microsoft.Office.Interop.PowerPoint

Namespace LibraryV2.Storage.PowerPoint.SlideDeck

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredSlideDeck
        Inherits IStoredItemDeck(Of IStoredSlide)

        Property SectionID As String
        Property NotifyWhenOutdated As Boolean

        ReadOnly Property IsSource As Boolean

        Function GetSectionIndex(presentation As Presentation) As Integer
        Function IsLinkedDeck() As Boolean
        Function IsSingleSlide() As Boolean
        Function IsLockedDeck() As Boolean

    End Interface

End Namespace
