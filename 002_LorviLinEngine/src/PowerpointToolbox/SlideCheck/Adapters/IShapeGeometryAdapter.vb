' Settable position and size of a shape as Single values, next to a read-only RectangleF, rotation
' and an aspect-ratio lock.
Namespace PowerpointToolbox.SlideCheck.Adapters
Public Interface IShapeGeometryAdapter
    Property Top As Single
    Property Bottom As Single
    Property Left As Single
    Property Right As Single
    Property Width As Single
    Property Height As Single
    ReadOnly Property Rectangle As RectangleF
    ReadOnly Property Rotation As Single
    Property LockAspectRatio As Boolean
End Interface
End Namespace
