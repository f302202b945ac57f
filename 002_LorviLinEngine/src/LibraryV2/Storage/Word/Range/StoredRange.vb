' Stored Word range record for the library cache. It adds a bookmark name to the common
' stored-item fields and reports the text-inserted tracking action.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Engine.LibraryV2.Storage.Word.Document
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.Word.Range
    <SerializedIn("StoredContentDeserializer", Method.JsonConverter, "Library cache")>
    Public Class StoredRange
        Inherits StoredItem
        Implements IStoredRange

        ''' <summary>
        ''' BookmarkName stays Nothing unless deserialization assigns it.
        ''' </summary>
        Public Sub New()
            ' For deserializer
        End Sub

        Public Sub New(id As String, name As String, text As String, lastEditor As String, lastModificationDate As DateTime, thumbnailFileNameWithoutExtension As String, thumbnail As Byte(), bookmarkName As String, tags As Tags)
            MyBase.New(id, name, text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
            Me.BookmarkName = bookmarkName
        End Sub

        Public Property BookmarkName As String Implements IStoredRange.BookmarkName

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                ' Ranges count as text insertions, not document insertions.
                Return LorviLinActions.LibTextInserted
            End Get
        End Property
    End Class


End Namespace
