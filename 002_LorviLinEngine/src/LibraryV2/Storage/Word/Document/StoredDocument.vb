' Stored Word document record for the library cache. It adds a page count to the common
' stored-item fields and reports the document-inserted tracking action.
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Common.Attributes
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.Word.Document
    <SerializedIn("StoredContentDeserializer", Method.JsonConverter, "Library cache")>
    Friend Class StoredDocument
        Inherits StoredItem
        Implements IStoredDocument

        ''' <summary>
        ''' PagesCount stays 0 unless deserialization assigns it.
        ''' </summary>
        Public Sub New()
            ' For deserializer
        End Sub

        Public Sub New(id As String, name As String, text As String, lastEditor As String, lastModificationDate As DateTime, thumbnailFileNameWithoutExtension As String, thumbnail As Byte(), pagesCount As Integer, tags As Tags)
            MyBase.New(id, name, text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
            Me.PagesCount = pagesCount
        End Sub

        Public Property PagesCount As Integer Implements IStoredDocument.PagesCount

        ''' <summary>
        ''' Whole documents are tracked separately from ranges, which report the text-inserted
        ''' action.
        ''' </summary>
        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                Return LorviLinActions.LibDocumentInserted
            End Get
        End Property
    End Class
End Namespace
