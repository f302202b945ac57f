' The base shared by stored library items, marked for JSON in the library cache: id, names,
' thumbnail, tags, text, last editor and modification date.
Imports LorviLin.Common.Attributes
Imports LorviLin.Stats.Tracking
Imports Newtonsoft.Json

Namespace LibraryV2.Storage.StoredContent

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Public Interface IStoredItem

        Property Id As String
        Property Name As String
        Property NameEvenIfEmpty As String
        ReadOnly Property ThumbnailFileName As String
        Property ThumbnailFullName As String
        Property Thumbnail As Byte()

        ReadOnly Property HasThumbnail As Boolean
        Property Tags As Tags
        Property Text As String
        Property LastEditor As String
        Property LastModificationDate As Date

        ''' <summary>
        ''' Excluded by Newtonsoft, so this value is never written to or read from the JSON.
        ''' </summary>
        <JsonIgnore>
        ReadOnly Property TrackingActionForInsert As LorviLinActions

    End Interface

End Namespace
