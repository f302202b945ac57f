Namespace LibraryV2.UI.Pane.Views
    ''' <summary>
    ''' The library pane's item. Only the opacity that the agenda previews share with it stands here.
    ''' </summary>
    Partial Public Class Item
        ''' <summary>
        ''' The opacity of an item's thumbnail while it fades.
        ''' </summary>
        Public Const ThumbnailOpacityLevel As Double = 0.5
    End Class
End Namespace
