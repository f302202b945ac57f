' Represents a stored sheet item from the library cache by adding a sheet index to the common
' stored-item fields, which it passes to the base constructor. Insert tracking is not available
' for a single sheet, so asking for its tracking action throws.
Imports LorviLin.Common.Attributes
Imports LorviLin.Engine.LibraryV2.Storage.StoredContent
Imports LorviLin.Stats.Tracking


Namespace LibraryV2.Storage.Excel.Sheet

    <SerializedIn("StoredContentDeserializer", Method.Json, "Library cache")>
    Friend Class StoredSheet : Inherits StoredItem : Implements IStoredSheet
        ''' <summary>
        ''' Assigned by the full constructor; the parameterless constructor leaves it at zero.
        ''' </summary>
        Public Property SheetIndex As Integer Implements IStoredSheet.SheetIndex

        Public Sub New()
            MyBase.New
        End Sub
        Public Sub New(id As String, name As String, text As String, sheetIndex As Integer, lastEditor As String, lastModificationDate As Date, thumbnailFileNameWithoutExtension As String, thumbnail() As Byte, tags As Tags)
            MyBase.New(id, name, text, lastEditor, lastModificationDate, thumbnailFileNameWithoutExtension, thumbnail, tags)
            Me.SheetIndex = sheetIndex
        End Sub

        Public Overrides ReadOnly Property TrackingActionForInsert As LorviLinActions
            Get
                Throw New NotSupportedException
            End Get
        End Property
    End Class
End Namespace
