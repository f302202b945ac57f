Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Slide
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent

Namespace LibraryV2.Storage.PowerPoint.DynamicTemplate

    ''' <summary>
    ''' Template slides grouped as one library item.
    ''' </summary>
    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredDynamicTemplate
        Inherits IStoredItemDeck(Of IStoredSlide)

    End Interface

End Namespace
