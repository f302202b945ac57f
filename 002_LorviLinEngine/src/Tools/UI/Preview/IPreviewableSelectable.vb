Namespace Tools.UI.Preview
    ''' <summary>
    ''' An item shown as a selectable card with preview images that can be scrolled.
    ''' </summary>
    Public Interface IPreviewableSelectable
        Property IsSelected As Boolean?
        ReadOnly Property CurrentPreview As Byte()
        ReadOnly Property HasPreviousPreview As Boolean
        ReadOnly Property HasNextPreview As Boolean
        ReadOnly Property IsHoverable As Boolean
        ReadOnly Property PreviewWidth As Double
        ReadOnly Property PreviewHeight As Double
    End Interface
End Namespace
