Imports LorviLin.ContentRepository.Tombstone
Imports LorviLin.Engine.LibraryV2.ContentSources

Namespace PowerPoint.Tombstone.DynamicTombstones
    ''' <summary>
    ''' A content item to place on a slide: its id, its stored shape and the tags that mark where
    ''' it came from.
    ''' </summary>
    Public Class ShapeToInsert
        Public ReadOnly Property TombstoneId As ITombstoneID
        Public ReadOnly Property ShapeData As Byte()
        Public ReadOnly Property PersistentData As ShapePersistentData

        Public Sub New(tombstoneId As ITombstoneID, shapeData As Byte(), persistentData As ShapePersistentData)
            Me.TombstoneId = tombstoneId
            Me.ShapeData = shapeData
            Me.PersistentData = persistentData
        End Sub
    End Class
End Namespace
