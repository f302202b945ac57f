' Groups sheets into one stored library item. Its last editor and modification date come from the
' sheets passed in. It has no text of its own, so Text is excluded from JSON, throws when read and
' ignores writes. Inserting a deck is tracked as a sheet insert.
Imports Newtonsoft.Json
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.Excel.Sheet
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking

Namespace LibraryV2.Storage.Excel.SheetDeck

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Friend Class StoredSheetDeck : Inherits StoredItem : Implements IStoredSheetDeck

        Public Property SubItems As IStoredSheet() Implements IStoredSheetDeck.SubItems

        <JsonIgnore>
        Public Overrides Property Text As String
            Get
                Throw New NotSupportedException
            End Get
            Set
                'nothing
            End Set
        End Property

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                Return LorviLinActions.LibSheetInserted
            End Get
        End Property

        Public Sub New()
            MyBase.New
        End Sub
        ''' <summary>
        ''' The sheet list must not be empty, because Max throws on an empty sequence. For example,
        ''' sheets dated day 1 and day 3 give day 3 and the editor of that sheet. On a tie, the
        ''' first matching sheet in list order wins.
        ''' </summary>
        Public Sub New(sheets As List(Of IStoredSheet), id As String, name As String, tags As Tags)
            MyBase.New(id, name, Nothing, GetLastEditor(sheets), GetLastModificationDate(sheets), String.Empty, Nothing, tags)
            Me.SubItems = sheets.ToArray
        End Sub

        Private Shared Function GetLastEditor(sheets As List(Of IStoredSheet)) As String
            Return sheets.First(Function(sheet) sheet.LastModificationDate = GetLastModificationDate(sheets)).LastEditor
        End Function
        Private Shared Function GetLastModificationDate(sheets As List(Of IStoredSheet)) As Date
            Return sheets.Max(Function(sheet) sheet.LastModificationDate)
        End Function
    End Class
End Namespace
