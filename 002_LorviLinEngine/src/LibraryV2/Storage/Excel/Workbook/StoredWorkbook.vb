' Builds a stored Excel workbook from a live workbook and holds it for the library cache. The
' factory runs the workbook's sheets through StoredSheetDeckFactory, keeps only the resulting
' sheets, and discards the intermediate deck's own id, name and tags. StoredWorkbook carries no
' text or thumbnail of its own. It reports the workbook-inserted tracking action.
Imports LorviLin.Engine.LibraryV2.Publish.Thumbnail
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.Excel.SheetDeck
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking
Imports Microsoft.Office.Interop

Namespace LibraryV2.Storage.Excel.Workbook
    Friend Class StoredWorkbookFactory
        Private ReadOnly Property ThumbnailCreator As IThumbnailCreator

        Friend Sub New(thumbnailCreator As IThumbnailCreator)
            Me.ThumbnailCreator = thumbnailCreator
        End Sub

        Public Function Build(workbook As MsExcel.Workbook, name As String, id As String, tags As Tags) As IStoredWorkbook
            ' For callers that already know the id and tags; the editor and date are the current
            ' user and UTC now.
            Return Build(workbook, name, id, Environment.UserName, Date.Now.ToUniversalTime(), tags)
        End Function

        Public Function Build(workbook As MsExcel.Workbook, name As String, lastEditor As String, lastModificationDate As DateTime) As IStoredWorkbook
            ' Passing Nothing for id and tags makes the private overload create a new GUID and an
            ' empty Tags.
            Return Build(workbook, name, Nothing, lastEditor, lastModificationDate, Nothing)
        End Function

        Private Function Build(workbook As MsExcel.Workbook, name As String, id As String, lastEditor As String, lastModificationDate As DateTime, tags As Tags) As IStoredWorkbook
            If id Is Nothing Then id = Guid.NewGuid.ToString
            If tags Is Nothing Then tags = New Tags
            Dim subDeckFactory As New StoredSheetDeckFactory(ThumbnailCreator)
            ' The default firstSheetIndex of 1 is used, so sheet indices start at 1 and only the
            ' first 20 visible sheets get thumbnails.
            Dim deck As IStoredSheetDeck = subDeckFactory.Build(workbook.Sheets, name)
            Return New StoredWorkbook(deck.SubItems.ToList, id, name, lastEditor, lastModificationDate, tags)
        End Function

    End Class

    <Common.Attributes.SerializedIn("StoredContentDeserializer", Common.Attributes.Method.JsonConverter, "Library cache")>
    Friend Class StoredWorkbook
        Inherits StoredContent.StoredItem
        Implements IStoredWorkbook

        ''' <summary>
        ''' SubItems stays Nothing until deserialization assigns it.
        ''' </summary>
        Public Sub New()
            ' For deserializer
        End Sub

        Public Sub New(sheets As List(Of IStoredSheet), id As String, name As String, lastEditor As String, lastModificationDate As Date, tags As Tags)
            ' The workbook gets Nothing as text, an empty thumbnail file name and no thumbnail
            ' bytes; previews live on its sheets.
            MyBase.New(id, name, Nothing, lastEditor, lastModificationDate, String.Empty, Nothing, tags)
            SubItems = sheets.ToArray
        End Sub

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                Return LorviLinActions.LibWorkbookInserted
            End Get
        End Property

        Public Property SubItems As IStoredSheet() Implements IStoredWorkbook.SubItems
    End Class
End Namespace
