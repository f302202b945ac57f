' Ties a live PowerPoint shape to its stored-shape record so that the record's identity can be
' written back onto the shape. ApplyMetadata builds edition info from the record's id, last
' modification date, name and last editor plus the given distant storage unit path, and saves it
' onto the shape.
Imports Microsoft.Office.Interop
Imports LorviLin.Engine.LibraryV2.Storage.PowerPoint.Shape
Imports LorviLin.Engine.PowerpointToolbox.ShapeLibrary

Namespace LibraryV2.Publish.Shape
    Friend Class ExtractedShape
        Implements Publish.Extraction.IExtractedItem(Of IPowerpointStoredShape)
        Private ReadOnly _shape As MsPowerPoint.Shape

        Public ReadOnly Property StoredItem As IPowerpointStoredShape Implements Publish.Extraction.IExtractedItem(Of IPowerpointStoredShape).StoredItem

        Public Sub New(shape As MsPowerPoint.Shape, storedShape As IPowerpointStoredShape)
            _shape = shape
            StoredItem = storedShape
        End Sub

        Public Sub ApplyMetadata(distantStorageUnitPath As String) Implements Extraction.IExtractedItem(Of IPowerpointStoredShape).ApplyMetadata
            Dim shapeData As New ShapeEditionInfo(StoredItem.Id, StoredItem.LastModificationDate, StoredItem.Name, StoredItem.LastEditor, distantStorageUnitPath)
            shapeData.Save(_shape)
        End Sub
    End Class
End Namespace
