' Size, position, crop margins and aspect-ratio lock of a shape as settable values. ScaleHeight
' and ScaleWidth are write-only, so a scale can be applied but not read back.
Namespace Tools.OfficeWrapper.OfficeShape
Public Interface IShapeFormat
    Property Height As Single
    Property Width As Single
    Property Left As Single
    Property Top As Single

    Property CropTop As Single
    Property CropLeft As Single
    Property CropBottom As Single
    Property CropRight As Single

    WriteOnly Property ScaleHeight As Single
    WriteOnly Property ScaleWidth As Single

    Property LockAspectRatio As Boolean
End Interface
End Namespace
