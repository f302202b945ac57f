' Says whether pictures are downloaded for a thumbnail or for a shape.
Namespace PowerPoint.Tombstone.DynamicTombstones
    Public Enum DownloadPicturesType
        ForThumbnail
        ForShape
    End Enum
End Namespace
